// Stand-in for the Northwoods GoDiagram WinForms library (outside code that no registry serves):
// the drawn primitives (shapes with pens and brushes, rounded rectangles, text, images, selection
// handles and strokes). Written from the calls of the GUI in part 040 only.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Resources;
using System.Windows.Forms;

namespace Northwoods.Go
{
    /// <summary>How a shape's interior is filled.</summary>
    public enum GoBrushStyle
    {
        None = 0,
        /// <summary>The Brush (BrushColor).</summary>
        Solid = 1,
        /// <summary>A top-to-bottom blend from BrushForeColor to BrushMidColor.</summary>
        Gradient = 2,
        // Higher values blend the same two colours on a diagonal.
    }

    /// <summary>A figure drawn with a pen and filled with a brush.</summary>
    public abstract class GoShape : GoObject
    {
        private Pen _pen = new Pen(Color.Black, 1);
        private Brush _brush;
        private GoBrushStyle _brushStyle = GoBrushStyle.Solid;
        private Color _foreColor = Color.White;
        private Color _midColor = Color.White;

        public virtual Pen Pen
        {
            get { return _pen; }
            set
            {
                _pen = value;
                InvalidateViews();
            }
        }

        public virtual Brush Brush
        {
            get { return _brush; }
            set
            {
                _brush = value;
                InvalidateViews();
            }
        }

        public Color PenColor
        {
            get { return _pen == null ? Color.Empty : _pen.Color; }
            set { Pen = new Pen(value, _pen == null ? 1 : _pen.Width) { DashStyle = _pen == null ? DashStyle.Solid : _pen.DashStyle }; }
        }

        public float PenWidth
        {
            get { return _pen == null ? 0 : _pen.Width; }
            set { Pen = new Pen(_pen == null ? Color.Black : _pen.Color, value) { DashStyle = _pen == null ? DashStyle.Solid : _pen.DashStyle }; }
        }

        public Color BrushColor
        {
            get
            {
                SolidBrush sb = _brush as SolidBrush;
                return sb == null ? Color.Empty : sb.Color;
            }
            set
            {
                _brushStyle = GoBrushStyle.Solid;
                Brush = new SolidBrush(value);
            }
        }

        public GoBrushStyle BrushStyle
        {
            get { return _brushStyle; }
            set
            {
                _brushStyle = value;
                InvalidateViews();
            }
        }

        public Color BrushForeColor
        {
            get { return _foreColor; }
            set
            {
                _foreColor = value;
                InvalidateViews();
            }
        }

        public Color BrushMidColor
        {
            get { return _midColor; }
            set
            {
                _midColor = value;
                InvalidateViews();
            }
        }

        /// <summary>The outline of the shape in document coordinates.</summary>
        public virtual GraphicsPath GetPath()
        {
            var path = new GraphicsPath();
            path.AddRectangle(Bounds);
            return path;
        }

        /// <summary>The brush the shape fills with at its current bounds, or Nothing.</summary>
        protected Brush MakeFill()
        {
            RectangleF r = Bounds;
            switch (_brushStyle)
            {
                case GoBrushStyle.None:
                    return null;
                case GoBrushStyle.Solid:
                    return _brush;
                default:
                    if (r.Width <= 0 || r.Height <= 0) return null;
                    float angle = _brushStyle == GoBrushStyle.Gradient ? 90f : 45f;
                    return new LinearGradientBrush(RectangleF.Inflate(r, 1, 1), _foreColor, _midColor, angle);
            }
        }

        public override void Paint(Graphics g, GoView view)
        {
            using (GraphicsPath path = GetPath())
            {
                Brush fill = MakeFill();
                if (fill != null) g.FillPath(fill, path);
                if (fill != null && fill != _brush) fill.Dispose();
                if (_pen != null) g.DrawPath(_pen, path);
            }
        }

        public override bool ContainsPoint(PointF p)
        {
            RectangleF r = Bounds;
            float m = _pen == null ? 0 : _pen.Width / 2;
            r.Inflate(m, m);
            return r.Contains(p);
        }
    }

    /// <summary>A rectangle with rounded corners.</summary>
    public class GoRoundedRectangle : GoShape
    {
        internal SizeF Corner { get; set; } = new SizeF(10, 10);

        public override GraphicsPath GetPath()
        {
            var path = new GraphicsPath();
            RectangleF r = Bounds;
            float cw = Math.Min(Corner.Width * 2, r.Width), ch = Math.Min(Corner.Height * 2, r.Height);
            if (cw <= 0 || ch <= 0)
            {
                path.AddRectangle(r);
                return path;
            }
            path.AddArc(r.Left, r.Top, cw, ch, 180, 90);
            path.AddArc(r.Right - cw, r.Top, cw, ch, 270, 90);
            path.AddArc(r.Right - cw, r.Bottom - ch, cw, ch, 0, 90);
            path.AddArc(r.Left, r.Bottom - ch, cw, ch, 90, 90);
            path.CloseFigure();
            return path;
        }
    }

    /// <summary>A piece of text. Its size follows the text; the Alignment spot stays put when it does.</summary>
    public class GoText : GoObject
    {
        /// <summary>Sub-hint: the text changed (old and new strings).</summary>
        public const int ChangedText = 1501;

        private string _text = string.Empty;
        private Font _font = new Font(FontFamily.GenericSansSerif, 10);
        private bool _multiline;
        private bool _wrapping;
        private float _wrappingWidth = 150;
        private int _alignment = TopLeft;

        public GoText()
        {
            AutoRescales = false;
            Resizable = false;
            Recompute();
        }

        public virtual string Text
        {
            get { return _text; }
            set
            {
                if (value == null) value = string.Empty;
                if (value == _text) return;
                string old = _text;
                _text = value;
                Recompute();
                Changed(ChangedText, 0, old, NullRect, 0, value, NullRect);
            }
        }

        public Font Font
        {
            get { return _font; }
            set
            {
                _font = value ?? _font;
                Recompute();
                InvalidateViews();
            }
        }

        internal Color TextColor { get; set; } = Color.Black;

        public bool Editable { get; set; }

        public bool Multiline
        {
            get { return _multiline; }
            set
            {
                _multiline = value;
                Recompute();
            }
        }

        public bool Wrapping
        {
            get { return _wrapping; }
            set
            {
                _wrapping = value;
                Recompute();
            }
        }

        public float WrappingWidth
        {
            get { return _wrappingWidth; }
            set
            {
                _wrappingWidth = value;
                Recompute();
            }
        }

        /// <summary>The spot that stays in place when the text changes size; also how lines align.</summary>
        public int Alignment
        {
            get { return _alignment; }
            set
            {
                _alignment = value;
                InvalidateViews();
            }
        }

        internal override bool CanEdit()
        {
            return Editable && base.CanEdit();
        }

        private SizeF Measure()
        {
            string s = _multiline ? _text : _text.Replace("\r", " ").Replace("\n", " ");
            if (s.Length == 0) s = " ";
            Size proposed = _wrapping ? new Size((int)Math.Max(1, _wrappingWidth), int.MaxValue) : new Size(int.MaxValue, int.MaxValue);
            TextFormatFlags flags = TextFormatFlags.NoPadding | (_wrapping ? TextFormatFlags.WordBreak : TextFormatFlags.SingleLine);
            if (_multiline && !_wrapping) flags &= ~TextFormatFlags.SingleLine;
            Size sz = TextRenderer.MeasureText(s, _font, proposed, flags);
            return new SizeF(sz.Width + 2, sz.Height);
        }

        private void Recompute()
        {
            SizeF sz = Measure();
            RectangleF b = Bounds;
            if (sz == b.Size) return;
            PointF keep = GetSpotLocation(_alignment);
            PointF newPos = SpotOf(new RectangleF(PointF.Empty, sz), _alignment);
            Bounds = new RectangleF(keep.X - newPos.X, keep.Y - newPos.Y, sz.Width, sz.Height);
        }

        public override void Paint(Graphics g, GoView view)
        {
            if (string.IsNullOrEmpty(_text)) return;
            using (var sf = new StringFormat())
            using (var brush = new SolidBrush(TextColor))
            {
                int a = _alignment;
                sf.Alignment = (a == TopLeft || a == BottomLeft || a == MiddleLeft) ? StringAlignment.Near
                    : (a == TopRight || a == BottomRight || a == MiddleRight) ? StringAlignment.Far : StringAlignment.Center;
                if (!_wrapping && !_multiline) sf.FormatFlags |= StringFormatFlags.NoWrap;
                string s = _multiline ? _text : _text.Replace("\r", " ").Replace("\n", " ");
                g.DrawString(s, _font, brush, Bounds, sf);
            }
        }
    }

    /// <summary>A picture, given directly or by resource name.</summary>
    public class GoImage : GoObject
    {
        /// <summary>Where images named by Name are looked up when the image has no ResourceManager of its own.</summary>
        public static ResourceManager DefaultResourceManager { get; set; }

        private Image _image;
        private string _name;

        public GoImage()
        {
            Resizable = false;
        }

        public ResourceManager ResourceManager { get; set; }

        public virtual Image Image
        {
            get { return _image; }
            set
            {
                _image = value;
                if (_image != null && (Width <= 0 || Height <= 0 || Size == new SizeF(10, 10)))
                    Size = _image.Size;
                InvalidateViews();
            }
        }

        /// <summary>The resource name of the image; setting it loads the image from the resource manager.</summary>
        public virtual string Name
        {
            get { return _name; }
            set
            {
                _name = value;
                ResourceManager rm = ResourceManager ?? DefaultResourceManager;
                Image img = null;
                if (rm != null && !string.IsNullOrEmpty(value))
                {
                    try
                    {
                        object o = rm.GetObject(value);
                        img = o as Image ?? (o as Icon)?.ToBitmap();
                    }
                    catch (MissingManifestResourceException)
                    {
                        img = null; // no such resources: the image stays empty
                    }
                }
                Image = img;
            }
        }

        public override void Paint(Graphics g, GoView view)
        {
            if (_image == null) return;
            g.DrawImage(_image, Bounds);
        }
    }

    /// <summary>A selection handle: a view object that marks a selected object; resize handles carry a spot as id.</summary>
    public class GoHandle : GoShape, IGoHandle
    {
        public GoHandle()
        {
            Brush = Brushes.White;
            Resizable = false;
            Movable = false;
        }

        public int HandleID { get; set; }

        /// <summary>The object the handle resizes or relinks.</summary>
        internal GoObject HandledObject { get; set; }

        /// <summary>The selected object the handle belongs to.</summary>
        internal GoObject SelectedObject { get; set; }

        /// <summary>The handle itself, as a diagram object.</summary>
        public GoObject GoObject => this;
    }

    /// <summary>The shape a stroke's points are drawn with.</summary>
    public enum GoStrokeStyle
    {
        Line,
        Straight,
        Bezier,
        RoundedLine,
        RoundedLineWithJumpGaps,
        RoundedLineWithJumpOvers,
        LineWithJumpOvers,
    }

    /// <summary>A line through a list of points.</summary>
    public class GoStroke : GoShape
    {
        private readonly List<PointF> _points = new List<PointF>();
        private GoStrokeStyle _style = GoStrokeStyle.Line;
        private Pen _highlightPen = new Pen(Color.Yellow, 5);
        private bool _highlight;

        public GoStroke()
        {
            Resizable = false;
            Reshapable = false;
        }

        public virtual GoStrokeStyle Style
        {
            get { return _style; }
            set
            {
                _style = value;
                InvalidateViews();
            }
        }

        public float Curviness { get; set; } = 10;

        /// <summary>How far from the line a point may be and still pick the stroke.</summary>
        public virtual float PickMargin => 3;

        public bool Highlight
        {
            get { return _highlight; }
            set
            {
                _highlight = value;
                InvalidateViews();
            }
        }

        internal Pen HighlightPen
        {
            get { return _highlightPen; }
            set
            {
                _highlightPen = value;
                InvalidateViews();
            }
        }

        public Color HighlightPenColor
        {
            get { return _highlightPen == null ? Color.Empty : _highlightPen.Color; }
            set { HighlightPen = new Pen(value, _highlightPen == null ? 5 : _highlightPen.Width); }
        }

        public float HighlightPenWidth
        {
            get { return _highlightPen == null ? 0 : _highlightPen.Width; }
            set { HighlightPen = new Pen(_highlightPen == null ? Color.Yellow : _highlightPen.Color, value); }
        }

        internal int PointsCount => _points.Count;

        public PointF GetPoint(int i)
        {
            return _points[i];
        }

        /// <summary>Puts a point into the line at <paramref name="i"/>; a link keeps such points when its ends move.</summary>
        public virtual void InsertPoint(int i, PointF p)
        {
            _points.Insert(Math.Max(0, Math.Min(i, _points.Count)), p);
            OnPointsEdited();
            UpdateBoundsFromPoints();
        }

        /// <summary>The index of the segment (from point i to point i + 1) nearest to <paramref name="p"/>.</summary>
        public int GetSegmentNearPoint(PointF p)
        {
            int best = 0;
            float bestDist = float.MaxValue;
            PointF near = PointF.Empty;
            for (int i = 0; i + 1 < _points.Count; i++)
            {
                NearestPointOnLine(_points[i], _points[i + 1], p, ref near);
                float d = Dist(near, p);
                if (d < bestDist)
                {
                    bestDist = d;
                    best = i;
                }
            }
            return best;
        }

        internal virtual void OnPointsEdited()
        {
        }

        internal List<PointF> PointList => _points;

        internal void SetPoints(IList<PointF> pts)
        {
            _points.Clear();
            _points.AddRange(pts);
            UpdateBoundsFromPoints();
        }

        internal void AddPoint(PointF p)
        {
            _points.Add(p);
            UpdateBoundsFromPoints();
        }

        internal void ClearPoints()
        {
            _points.Clear();
            UpdateBoundsFromPoints();
        }

        private void UpdateBoundsFromPoints()
        {
            RectangleF old = Bounds;
            if (_points.Count == 0)
            {
                SetBoundsQuietly(new RectangleF(old.Location, SizeF.Empty));
            }
            else
            {
                float l = float.MaxValue, t = float.MaxValue, r = float.MinValue, b = float.MinValue;
                foreach (PointF p in _points)
                {
                    l = Math.Min(l, p.X);
                    t = Math.Min(t, p.Y);
                    r = Math.Max(r, p.X);
                    b = Math.Max(b, p.Y);
                }
                SetBoundsQuietly(RectangleF.FromLTRB(l, t, r, b));
            }
            if (Parent != null) Parent.OnChildBoundsChanged(this, old);
            InvalidateViews();
        }

        /// <summary>Moving or sizing a stroke maps its points into the new bounds.</summary>
        public override RectangleF Bounds
        {
            get { return base.Bounds; }
            set
            {
                RectangleF old = base.Bounds;
                if (old == value) return;
                if (_points.Count > 0)
                {
                    float sx = old.Width > 0 ? value.Width / old.Width : 1;
                    float sy = old.Height > 0 ? value.Height / old.Height : 1;
                    for (int i = 0; i < _points.Count; i++)
                        _points[i] = new PointF(value.X + (_points[i].X - old.X) * sx, value.Y + (_points[i].Y - old.Y) * sy);
                }
                base.Bounds = value;
            }
        }

        /// <summary>
        /// The nearest point to <paramref name="p"/> on the segment from <paramref name="a"/> to
        /// <paramref name="b"/>, in <paramref name="result"/>; True when it lies strictly between the ends.
        /// </summary>
        public static bool NearestPointOnLine(PointF a, PointF b, PointF p, ref PointF result)
        {
            float dx = b.X - a.X, dy = b.Y - a.Y;
            float len2 = dx * dx + dy * dy;
            if (len2 == 0)
            {
                result = a;
                return false;
            }
            float t = ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / len2;
            bool inside = t > 0 && t < 1;
            t = Math.Max(0, Math.Min(1, t));
            result = new PointF(a.X + t * dx, a.Y + t * dy);
            return inside;
        }

        public override GraphicsPath GetPath()
        {
            var path = new GraphicsPath();
            if (_points.Count < 2) return path;
            PointF[] pts = _points.ToArray();
            switch (_style)
            {
                case GoStrokeStyle.Bezier:
                    if (pts.Length == 4)
                    {
                        path.AddBezier(pts[0], pts[1], pts[2], pts[3]);
                    }
                    else if (pts.Length == 2 && Curviness != 0)
                    {
                        // A curve bowed sideways by Curviness.
                        float mx = (pts[0].X + pts[1].X) / 2, my = (pts[0].Y + pts[1].Y) / 2;
                        float dx = pts[1].X - pts[0].X, dy = pts[1].Y - pts[0].Y;
                        float len = (float)Math.Sqrt(dx * dx + dy * dy);
                        PointF c = len == 0 ? new PointF(mx, my) : new PointF(mx - dy / len * Curviness, my + dx / len * Curviness);
                        path.AddBezier(pts[0], c, c, pts[1]);
                    }
                    else
                    {
                        path.AddCurve(pts);
                    }
                    break;
                case GoStrokeStyle.RoundedLine:
                // In this stub both jump styles are drawn exactly like RoundedLine: a crossing
                // with another stroke gets no hop and no gap. GoDiagram itself draws jump-overs or
                // gaps where a stroke with these styles crosses other strokes.
                case GoStrokeStyle.RoundedLineWithJumpGaps:
                case GoStrokeStyle.RoundedLineWithJumpOvers:
                    AddRounded(path, pts, Math.Max(1, Curviness));
                    break;
                // In this stub LineWithJumpOvers ends up here and is drawn as plain straight
                // segments with no hops where it crosses other strokes. GoDiagram draws jump-overs
                // at those crossings.
                default:
                    path.AddLines(pts);
                    break;
            }
            return path;
        }

        private static void AddRounded(GraphicsPath path, PointF[] pts, float radius)
        {
            if (pts.Length < 3)
            {
                path.AddLines(pts);
                return;
            }
            PointF start = pts[0];
            for (int i = 1; i < pts.Length - 1; i++)
            {
                PointF p = pts[i], prev = pts[i - 1], next = pts[i + 1];
                float d1 = Dist(prev, p), d2 = Dist(p, next);
                float r = Math.Min(radius, Math.Min(d1, d2) / 2);
                PointF a = d1 == 0 ? p : new PointF(p.X + (prev.X - p.X) * r / d1, p.Y + (prev.Y - p.Y) * r / d1);
                PointF b = d2 == 0 ? p : new PointF(p.X + (next.X - p.X) * r / d2, p.Y + (next.Y - p.Y) * r / d2);
                path.AddLine(start, a);
                path.AddBezier(a, p, p, b);
                start = b;
            }
            path.AddLine(start, pts[pts.Length - 1]);
        }

        internal static float Dist(PointF a, PointF b)
        {
            float dx = b.X - a.X, dy = b.Y - a.Y;
            return (float)Math.Sqrt(dx * dx + dy * dy);
        }

        public override void Paint(Graphics g, GoView view)
        {
            if (_points.Count < 2) return;
            using (GraphicsPath path = GetPath())
            {
                if (_highlight && _highlightPen != null) g.DrawPath(_highlightPen, path);
                if (Pen != null) g.DrawPath(Pen, path);
            }
        }

        public override bool ContainsPoint(PointF p)
        {
            if (_points.Count < 2) return false;
            float margin = PickMargin + PenWidth / 2;
            using (GraphicsPath path = GetPath())
            {
                path.Flatten();
                PointF[] pts = path.PathPoints;
                PointF near = PointF.Empty;
                for (int i = 1; i < pts.Length; i++)
                {
                    NearestPointOnLine(pts[i - 1], pts[i], p, ref near);
                    if (Dist(near, p) <= margin) return true;
                }
            }
            return false;
        }
    }
}
