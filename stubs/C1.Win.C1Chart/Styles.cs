// Stand-in for ComponentOne C1Chart (outside library, not served by any registry): the style
// objects (text/box styles, borders, line, symbol and fill styles, grid lines) that the program
// sets, with the GDI+ pens, brushes and symbols the chart paints from them. Written from the
// program's calls.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace C1.Win.C1Chart
{
    public class Border
    {
        internal System.Action OnChanged;
        private BorderStyleEnum _style = BorderStyleEnum.None;
        private Color _color = Color.Black;
        private int _thickness = 1;

        public BorderStyleEnum BorderStyle { get { return _style; } set { _style = value; OnChanged?.Invoke(); } }
        public Color Color { get { return _color; } set { _color = value; OnChanged?.Invoke(); } }
        public int Thickness { get { return _thickness; } set { _thickness = value; OnChanged?.Invoke(); } }

        internal void Draw(Graphics g, Rectangle r)
        {
            if (_style == BorderStyleEnum.None || _thickness <= 0 || r.Width <= 0 || r.Height <= 0) return;
            using (var pen = new Pen(_color, _thickness))
            {
                if (_style == BorderStyleEnum.Dashed) pen.DashStyle = DashStyle.Dash;
                else if (_style == BorderStyleEnum.Dotted) pen.DashStyle = DashStyle.Dot;
                g.DrawRectangle(pen, r.X, r.Y, r.Width - 1, r.Height - 1);
            }
        }
    }

    /// <summary>Appearance of a chart element: colours, gradient, border, font and text
    /// alignment.</summary>
    public class Style
    {
        internal System.Action OnChanged;
        private Color _back = Color.Transparent, _back2 = Color.Empty, _fore = Color.Empty;
        private GradientStyleEnum _gradient = GradientStyleEnum.None;
        private Font _font;
        private AlignHorzEnum _h = AlignHorzEnum.General;
        private AlignVertEnum _v = AlignVertEnum.Center;
        private RotationEnum _rot = RotationEnum.Rotate0;
        private bool _wrap = true;

        public Style()
        {
            Border = new Border { OnChanged = () => OnChanged?.Invoke() };
        }

        public Color BackColor { get { return _back; } set { _back = value; OnChanged?.Invoke(); } }
        public Color BackColor2 { get { return _back2; } set { _back2 = value; OnChanged?.Invoke(); } }
        public Color ForeColor { get { return _fore; } set { _fore = value; OnChanged?.Invoke(); } }
        public GradientStyleEnum GradientStyle { get { return _gradient; } set { _gradient = value; OnChanged?.Invoke(); } }
        public Border Border { get; }
        public Font Font { get { return _font; } set { _font = value; OnChanged?.Invoke(); } }
        public AlignHorzEnum HorizontalAlignment { get { return _h; } set { _h = value; OnChanged?.Invoke(); } }
        public AlignVertEnum VerticalAlignment { get { return _v; } set { _v = value; OnChanged?.Invoke(); } }
        public RotationEnum Rotation { get { return _rot; } set { _rot = value; OnChanged?.Invoke(); } }
        public bool Autowrap { get { return _wrap; } set { _wrap = value; OnChanged?.Invoke(); } }

        /// <summary>False leaves the background unpainted.</summary>
        public bool Opaque { get { return _opaque; } set { _opaque = value; OnChanged?.Invoke(); } }
        private bool _opaque = true;

        internal Font FontOr(Font fallback) => _font ?? fallback;
        internal Color ForeOr(Color fallback) => _fore.IsEmpty ? fallback : _fore;

        /// <summary>Fills a rectangle with the back colour, or the gradient to BackColor2.</summary>
        internal void FillBackground(Graphics g, Rectangle r)
        {
            if (r.Width <= 0 || r.Height <= 0 || !_opaque) return;
            if (_gradient != GradientStyleEnum.None && !_back2.IsEmpty)
            {
                using (var b = Brushes.Gradient(r, _back, _back2, _gradient)) g.FillRectangle(b, r);
            }
            else if (_back.A > 0)
            {
                using (var b = new SolidBrush(_back)) g.FillRectangle(b, r);
            }
        }

        /// <summary>Draws text inside a rectangle with the style's alignment, rotation and
        /// wrapping.</summary>
        internal void DrawText(Graphics g, string text, Rectangle r, Font fallbackFont, Color fallbackFore)
        {
            if (string.IsNullOrEmpty(text) || r.Width <= 0 || r.Height <= 0) return;
            var font = FontOr(fallbackFont);
            using (var brush = new SolidBrush(ForeOr(fallbackFore)))
            using (var sf = new StringFormat())
            {
                sf.Alignment = _h == AlignHorzEnum.Near ? StringAlignment.Near : _h == AlignHorzEnum.Far ? StringAlignment.Far : StringAlignment.Center;
                sf.LineAlignment = _v == AlignVertEnum.Top ? StringAlignment.Near : _v == AlignVertEnum.Bottom ? StringAlignment.Far : StringAlignment.Center;
                if (!_wrap) sf.FormatFlags |= StringFormatFlags.NoWrap;
                if (_rot == RotationEnum.Rotate0)
                {
                    g.DrawString(text, font, brush, r, sf);
                    return;
                }
                var state = g.Save();
                g.TranslateTransform(r.X + r.Width / 2f, r.Y + r.Height / 2f);
                float angle = _rot == RotationEnum.Rotate90 ? 90 : _rot == RotationEnum.Rotate180 ? 180 : 270;
                g.RotateTransform(angle);
                bool swap = _rot != RotationEnum.Rotate180;
                float w = swap ? r.Height : r.Width, h = swap ? r.Width : r.Height;
                g.DrawString(text, font, brush, new RectangleF(-w / 2, -h / 2, w, h), sf);
                g.Restore(state);
            }
        }

        /// <summary>The size of text in this style (rotated where the style rotates it).</summary>
        internal Size MeasureText(Graphics g, string text, Font fallbackFont, int maxWidth)
        {
            if (string.IsNullOrEmpty(text)) return Size.Empty;
            var sz = g.MeasureString(text, FontOr(fallbackFont), maxWidth > 0 && _wrap ? maxWidth : int.MaxValue);
            var s = new Size((int)Math.Ceiling(sz.Width) + 2, (int)Math.Ceiling(sz.Height) + 2);
            return _rot == RotationEnum.Rotate90 || _rot == RotationEnum.Rotate270 ? new Size(s.Height, s.Width) : s;
        }
    }

    /// <summary>Line appearance of a series. Unset properties of a point style leave the series
    /// values in place.</summary>
    public class LineStyle
    {
        internal System.Action OnChanged;
        private Color? _color;
        private Color _defColor = Color.Black;
        private LinePatternEnum? _pattern;
        private int? _thickness;

        public LineStyle() { }
        internal LineStyle(System.Action changed) { OnChanged = changed; }

        public Color Color { get { return _color ?? _defColor; } set { _color = value; OnChanged?.Invoke(); } }
        public LinePatternEnum Pattern { get { return _pattern ?? LinePatternEnum.Solid; } set { _pattern = value; OnChanged?.Invoke(); } }
        public int Thickness { get { return _thickness ?? 1; } set { _thickness = value; OnChanged?.Invoke(); } }

        internal bool ColorSet => _color.HasValue;
        internal void SetDefaultColor(Color c) { _defColor = c; }

        internal LineStyle Over(LineStyle baseStyle)
        {
            return new LineStyle
            {
                _color = _color ?? baseStyle.Color,
                _pattern = _pattern ?? baseStyle.Pattern,
                _thickness = _thickness ?? baseStyle.Thickness
            };
        }

        internal Pen CreatePen()
        {
            var pen = new Pen(Color, Math.Max(1, Thickness));
            switch (Pattern)
            {
                case LinePatternEnum.Dash: pen.DashStyle = DashStyle.Dash; break;
                case LinePatternEnum.Dot: pen.DashStyle = DashStyle.Dot; break;
                case LinePatternEnum.DashDot: pen.DashStyle = DashStyle.DashDot; break;
                case LinePatternEnum.DashDotDot: pen.DashStyle = DashStyle.DashDotDot; break;
            }
            return pen;
        }
    }

    /// <summary>Symbol (marker) appearance of a series.</summary>
    public class SymbolStyle
    {
        internal System.Action OnChanged;
        private Color? _color, _outline;
        private Color _defColor = Color.Black;
        private SymbolShapeEnum? _shape;
        private SymbolShapeEnum _defShape = SymbolShapeEnum.Box;
        private int? _size;

        public SymbolStyle() { }
        internal SymbolStyle(System.Action changed) { OnChanged = changed; }

        public Color Color { get { return _color ?? _defColor; } set { _color = value; OnChanged?.Invoke(); } }
        public Color OutlineColor { get { return _outline ?? Color.Empty; } set { _outline = value; OnChanged?.Invoke(); } }
        public SymbolShapeEnum Shape { get { return _shape ?? _defShape; } set { _shape = value; OnChanged?.Invoke(); } }
        public int Size { get { return _size ?? 5; } set { _size = value; OnChanged?.Invoke(); } }

        internal bool ColorSet => _color.HasValue;
        internal bool ShapeSet => _shape.HasValue;
        internal void SetDefaultColor(Color c) { _defColor = c; }
        internal void SetDefaultShape(SymbolShapeEnum s) { _defShape = s; }

        internal SymbolStyle Over(SymbolStyle baseStyle)
        {
            return new SymbolStyle
            {
                _color = _color ?? baseStyle.Color,
                _outline = _outline ?? baseStyle.OutlineColor,
                _shape = _shape ?? baseStyle.Shape,
                _size = _size ?? baseStyle.Size
            };
        }

        /// <summary>Draws the symbol centred on a point.</summary>
        internal void Draw(Graphics g, PointF c)
        {
            var shape = Shape;
            if (shape == SymbolShapeEnum.None) return;
            float h = Math.Max(2, Size) / 2f;
            Color fill = Color;
            Color outline = OutlineColor.IsEmpty ? fill : OutlineColor;
            using (var b = new SolidBrush(fill))
            using (var p = new Pen(outline))
            {
                switch (shape)
                {
                    case SymbolShapeEnum.Dot:
                    case SymbolShapeEnum.Circle:
                        g.FillEllipse(b, c.X - h, c.Y - h, 2 * h, 2 * h);
                        g.DrawEllipse(p, c.X - h, c.Y - h, 2 * h, 2 * h);
                        break;
                    case SymbolShapeEnum.Tri:
                        Polygon(g, b, p, new[] { new PointF(c.X, c.Y - h), new PointF(c.X + h, c.Y + h), new PointF(c.X - h, c.Y + h) });
                        break;
                    case SymbolShapeEnum.InvertedTri:
                        Polygon(g, b, p, new[] { new PointF(c.X - h, c.Y - h), new PointF(c.X + h, c.Y - h), new PointF(c.X, c.Y + h) });
                        break;
                    case SymbolShapeEnum.Diamond:
                        Polygon(g, b, p, new[] { new PointF(c.X, c.Y - h), new PointF(c.X + h, c.Y), new PointF(c.X, c.Y + h), new PointF(c.X - h, c.Y) });
                        break;
                    case SymbolShapeEnum.Star:
                    {
                        var pts = new PointF[10];
                        for (int i = 0; i < 10; i++)
                        {
                            double a = -Math.PI / 2 + i * Math.PI / 5;
                            float r = i % 2 == 0 ? h : h / 2.2f;
                            pts[i] = new PointF(c.X + (float)(r * Math.Cos(a)), c.Y + (float)(r * Math.Sin(a)));
                        }
                        Polygon(g, b, p, pts);
                        break;
                    }
                    case SymbolShapeEnum.VerticalLine:
                        using (var lp = new Pen(fill, 2)) g.DrawLine(lp, c.X, c.Y - h, c.X, c.Y + h);
                        break;
                    case SymbolShapeEnum.HorizontalLine:
                        using (var lp = new Pen(fill, 2)) g.DrawLine(lp, c.X - h, c.Y, c.X + h, c.Y);
                        break;
                    case SymbolShapeEnum.Cross:
                        using (var lp = new Pen(fill, 2))
                        {
                            g.DrawLine(lp, c.X - h, c.Y - h, c.X + h, c.Y + h);
                            g.DrawLine(lp, c.X - h, c.Y + h, c.X + h, c.Y - h);
                        }
                        break;
                    default:
                        g.FillRectangle(b, c.X - h, c.Y - h, 2 * h, 2 * h);
                        g.DrawRectangle(p, c.X - h, c.Y - h, 2 * h, 2 * h);
                        break;
                }
            }
        }

        private static void Polygon(Graphics g, Brush b, Pen p, PointF[] pts)
        {
            g.FillPolygon(b, pts);
            g.DrawPolygon(p, pts);
        }
    }

    /// <summary>Fill appearance of bars, areas and Gantt bars.</summary>
    public class FillStyle
    {
        internal System.Action OnChanged;
        private Color? _c1, _c2;
        private Color _defColor = Color.SteelBlue;
        private FillTypeEnum? _type;
        private GradientStyleEnum? _gradient;
        private HatchStyleEnum? _hatch;

        public FillStyle() { }
        internal FillStyle(System.Action changed) { OnChanged = changed; }

        public Color Color1 { get { return _c1 ?? _defColor; } set { _c1 = value; OnChanged?.Invoke(); } }
        public Color Color2 { get { return _c2 ?? Color.White; } set { _c2 = value; OnChanged?.Invoke(); } }
        public FillTypeEnum FillType { get { return _type ?? FillTypeEnum.Solid; } set { _type = value; OnChanged?.Invoke(); } }
        public GradientStyleEnum GradientStyle { get { return _gradient ?? GradientStyleEnum.Horizontal; } set { _gradient = value; OnChanged?.Invoke(); } }
        public HatchStyleEnum HatchStyle { get { return _hatch ?? HatchStyleEnum.WideDownwardDiagonal; } set { _hatch = value; OnChanged?.Invoke(); } }

        internal bool Color1Set => _c1.HasValue;
        internal void SetDefaultColor(Color c) { _defColor = c; }

        internal bool AnySet => _c1.HasValue || _c2.HasValue || _type.HasValue || _gradient.HasValue || _hatch.HasValue;

        internal FillStyle Over(FillStyle baseStyle)
        {
            return new FillStyle
            {
                _c1 = _c1 ?? baseStyle.Color1,
                _c2 = _c2 ?? baseStyle.Color2,
                _type = _type ?? baseStyle.FillType,
                _gradient = _gradient ?? baseStyle.GradientStyle,
                _hatch = _hatch ?? baseStyle.HatchStyle
            };
        }

        internal Brush CreateBrush(RectangleF r)
        {
            switch (FillType)
            {
                case FillTypeEnum.Gradient:
                    return Brushes.Gradient(Rectangle.Round(r), Color1, Color2, GradientStyle);
                case FillTypeEnum.Hatch:
                    HatchStyle hs;
                    switch (HatchStyle)
                    {
                        case HatchStyleEnum.WideUpwardDiagonal: hs = System.Drawing.Drawing2D.HatchStyle.WideUpwardDiagonal; break;
                        case HatchStyleEnum.Cross: hs = System.Drawing.Drawing2D.HatchStyle.Cross; break;
                        case HatchStyleEnum.DiagonalCross: hs = System.Drawing.Drawing2D.HatchStyle.DiagonalCross; break;
                        default: hs = System.Drawing.Drawing2D.HatchStyle.WideDownwardDiagonal; break;
                    }
                    return new HatchBrush(hs, Color1, Color2);
                default:
                    return new SolidBrush(Color1);
            }
        }
    }

    /// <summary>Major or minor grid lines of an axis.</summary>
    public class ChartGridStyle
    {
        internal System.Action OnChanged;
        private bool _visible;
        private Color _color = Color.LightGray;
        private LinePatternEnum _pattern = LinePatternEnum.Dash;
        private int _thickness = 1;

        public bool Visible { get { return _visible; } set { _visible = value; OnChanged?.Invoke(); } }
        public Color Color { get { return _color; } set { _color = value; OnChanged?.Invoke(); } }
        public LinePatternEnum Pattern { get { return _pattern; } set { _pattern = value; OnChanged?.Invoke(); } }
        public int Thickness { get { return _thickness; } set { _thickness = value; OnChanged?.Invoke(); } }
        public object Spacing { get; set; }
    }

    internal static class Brushes
    {
        public static Brush Gradient(Rectangle r, Color c1, Color c2, GradientStyleEnum style)
        {
            if (r.Width <= 0) r.Width = 1;
            if (r.Height <= 0) r.Height = 1;
            switch (style)
            {
                case GradientStyleEnum.Vertical:
                    return new LinearGradientBrush(r, c1, c2, LinearGradientMode.Vertical);
                case GradientStyleEnum.ForwardDiagonal:
                    return new LinearGradientBrush(r, c1, c2, LinearGradientMode.ForwardDiagonal);
                case GradientStyleEnum.BackwardDiagonal:
                    return new LinearGradientBrush(r, c1, c2, LinearGradientMode.BackwardDiagonal);
                case GradientStyleEnum.VerticalCenter:
                case GradientStyleEnum.HorizontalCenter:
                {
                    var b = new LinearGradientBrush(r, c1, c2, style == GradientStyleEnum.VerticalCenter ? LinearGradientMode.Vertical : LinearGradientMode.Horizontal);
                    // Colour 1 at both edges, colour 2 in the middle.
                    b.SetBlendTriangularShape(0.5f);
                    return b;
                }
                default:
                    return new LinearGradientBrush(r, c1, c2, LinearGradientMode.Horizontal);
            }
        }
    }
}
