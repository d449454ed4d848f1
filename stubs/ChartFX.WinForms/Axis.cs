// Stand-in for the ChartFX.WinForms chart library (outside library, not served by any registry):
// axes (range, steps, label format, title, sections, custom grid lines, scroll view), panes and
// the background adornments. Written from the program's calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;

namespace ChartFX.WinForms
{
    /// <summary>Number format of axis labels.</summary>
    public class LabelsFormat
    {
        internal Action OnChanged;
        private AxisFormat _format = AxisFormat.Number;
        private int _decimals = -1;
        private string _custom = "";

        public AxisFormat Format { get { return _format; } set { _format = value; OnChanged?.Invoke(); } }

        /// <summary>Decimals shown (automatic until set).</summary>
        public int Decimals { get { return _decimals < 0 ? 2 : _decimals; } set { _decimals = value; OnChanged?.Invoke(); } }

        public string CustomFormat { get { return _custom; } set { _custom = value ?? ""; OnChanged?.Invoke(); } }

        internal string FormatValue(double v, double step)
        {
            var c = CultureInfo.CurrentCulture;
            try
            {
                switch (_format)
                {
                    case AxisFormat.Date:
                    case AxisFormat.Time:
                    case AxisFormat.DateTime:
                        if (v < -657434 || v > 2958465) return "";
                        var d = DateTime.FromOADate(v);
                        if (_custom.Length > 0) return d.ToString(_custom, c);
                        return d.ToString(_format == AxisFormat.Date ? "d" : _format == AxisFormat.Time ? "t" : "g", c);
                    case AxisFormat.Percentage:
                        return v.ToString(_custom.Length > 0 ? _custom : "P" + AutoDecimals(step * 100), c);
                    case AxisFormat.Scientific:
                        return v.ToString(_custom.Length > 0 ? _custom : "E" + Decimals, c);
                    case AxisFormat.Currency:
                        return v.ToString(_custom.Length > 0 ? _custom : "C" + AutoDecimals(step), c);
                    case AxisFormat.None:
                        return _custom.Length > 0 ? v.ToString(_custom, c) : Math.Round(v, 10).ToString("G", c);
                    default:
                        return v.ToString(_custom.Length > 0 ? _custom : "N" + AutoDecimals(step), c);
                }
            }
            catch (FormatException)
            {
                return v.ToString(c);
            }
        }

        private int AutoDecimals(double step)
        {
            if (_decimals >= 0) return _decimals;
            if (!(step > 0)) return 2;
            return Math.Max(0, Math.Min(10, (int)Math.Ceiling(-Math.Log10(step) - 1e-9)));
        }
    }

    /// <summary>A coloured band of an axis between two values.</summary>
    public class AxisSection
    {
        public AxisSection() { }

        public AxisSection(double from, double to, Color backColor)
        {
            From = from;
            To = to;
            BackColor = backColor;
        }

        public double From { get; set; }
        public double To { get; set; }
        public Color BackColor { get; set; }
        public string Text { get; set; }
        public bool Visible { get; set; } = true;
        public int Series { get; set; } = -1;
    }

    public class AxisSectionCollection : IEnumerable
    {
        private readonly Chart _chart;
        internal readonly List<AxisSection> Items = new List<AxisSection>();
        internal AxisSectionCollection(Chart chart) { _chart = chart; }
        public int Count => Items.Count;
        public AxisSection this[int i] => Items[i];
        public void Add(AxisSection s) { Items.Add(s); _chart.Invalidate(); }
        public void Clear() { Items.Clear(); _chart.Invalidate(); }
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    /// <summary>A line across the plot at a value, with a text.</summary>
    public class CustomGridLine
    {
        public double Value { get; set; }
        public Color Color { get; set; } = Color.Black;
        public DashStyle Style { get; set; } = DashStyle.Solid;
        public short Width { get; set; } = 1;
        public string Text { get; set; }
    }

    public class CustomGridLineCollection : IEnumerable
    {
        private readonly Chart _chart;
        internal readonly List<CustomGridLine> Items = new List<CustomGridLine>();
        internal CustomGridLineCollection(Chart chart) { _chart = chart; }
        public int Count => Items.Count;
        public CustomGridLine this[int i] => Items[i];
        public void Add(CustomGridLine g) { Items.Add(g); _chart.Invalidate(); }
        public void AddRange(CustomGridLine[] gs) { Items.AddRange(gs); _chart.Invalidate(); }
        public void Clear() { Items.Clear(); _chart.Invalidate(); }
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    /// <summary>An axis. Min and Max are automatic (from the data it shows) until set;
    /// ResetScale makes them automatic again.</summary>
    public class Axis
    {
        internal readonly Chart Chart;
        private double _min = double.NaN, _max = double.NaN, _step = double.NaN, _minorStep = double.NaN;
        private short _angle;

        internal Axis(Chart chart)
        {
            Chart = chart;
            LabelsFormat = new LabelsFormat { OnChanged = chart.Invalidate };
            Title = new Title { OnChanged = chart.Invalidate };
            Sections = new AxisSectionCollection(chart);
            CustomGridLines = new CustomGridLineCollection(chart);
        }

        public double Min
        {
            get { return double.IsNaN(_min) ? AutoRange().Item1 : _min; }
            set { _min = value; Chart.Invalidate(); }
        }

        public double Max
        {
            get { return double.IsNaN(_max) ? AutoRange().Item2 : _max; }
            set { _max = value; Chart.Invalidate(); }
        }

        public double Step
        {
            get { return double.IsNaN(_step) || _step <= 0 ? NiceStep(Max - Min) : _step; }
            set { _step = value; Chart.Invalidate(); }
        }

        public double MinorStep
        {
            get { return double.IsNaN(_minorStep) || _minorStep <= 0 ? Step / 2 : _minorStep; }
            set { _minorStep = value; Chart.Invalidate(); }
        }

        public LabelsFormat LabelsFormat { get; }
        public Title Title { get; }
        public AxisSectionCollection Sections { get; }
        /// <summary>
        /// This stub's chart draws custom grid lines only for the Y axes of its panes. Lines added
        /// to AxisX are kept but never drawn, whereas ChartFX draws custom grid lines on the X axis
        /// as well.
        /// </summary>
        public CustomGridLineCollection CustomGridLines { get; }
        public short LabelAngle { get { return _angle; } set { _angle = value; Chart.Invalidate(); } }

        /// <summary>Whether the chart reports label drawing for this axis.</summary>
        public bool Notify { get; set; }

        /// <summary>
        /// Notify, AutoScroll and Visible are only stored here. No label event is raised, and every
        /// axis is drawn and scrolled the same whatever these properties hold. In ChartFX, Notify
        /// makes the chart raise GetAxisLabel for the axis's labels, and an axis with Visible false
        /// is not drawn.
        /// </summary>
        public bool AutoScroll { get; set; }
        public bool Visible { get; set; } = true;

        /// <summary>Makes Min, Max and the steps automatic again.</summary>
        public void ResetScale()
        {
            _min = _max = _step = _minorStep = double.NaN;
            Chart.Invalidate();
        }

        internal virtual Tuple<double, double> AutoRange() => Chart.AutoRange(this);

        internal static double NiceStep(double span)
        {
            if (!(span > 0) || double.IsInfinity(span)) return 1;
            double raw = span / 6;
            double mag = Math.Pow(10, Math.Floor(Math.Log10(raw)));
            double n = raw / mag;
            return (n < 1.5 ? 1 : n < 3 ? 2 : n < 7 ? 5 : 10) * mag;
        }

        /// <summary>The range drawn: the scroll view where one is set, else Min..Max.</summary>
        internal virtual void ViewRange(out double min, out double max)
        {
            min = Min;
            max = Max;
        }
    }

    /// <summary>The X axis, which can show a part of its range (the scroll view).</summary>
    public class AxisX : Axis
    {
        private double _viewMin = double.NaN, _viewMax = double.NaN;

        internal AxisX(Chart chart) : base(chart) { }

        /// <summary>Shows the part min..max of the axis range.</summary>
        public void SetScrollView(double min, double max)
        {
            if (max < min) { var t = min; min = max; max = t; }
            _viewMin = min;
            _viewMax = max;
            Chart.Invalidate();
        }

        /// <summary>The part of the axis range shown.</summary>
        public void GetScrollView(out double min, out double max)
        {
            ViewRange(out min, out max);
        }

        internal bool HasScrollView
        {
            get
            {
                double lo, hi;
                ViewRange(out lo, out hi);
                return lo > Min || hi < Max;
            }
        }

        internal override void ViewRange(out double min, out double max)
        {
            double lo = Min, hi = Max;
            min = double.IsNaN(_viewMin) ? lo : Math.Max(lo, _viewMin);
            max = double.IsNaN(_viewMax) ? hi : Math.Min(hi, _viewMax);
            if (!(max > min)) { min = lo; max = hi; }
        }

        internal void ClearScrollView()
        {
            _viewMin = _viewMax = double.NaN;
        }
    }

    public class AxisY : Axis
    {
        internal Pane Pane;
        internal AxisY(Chart chart) : base(chart) { }
    }

    /// <summary>A horizontal band of the plot with its own Y axis; series are assigned to a pane
    /// through SeriesAttributes.Pane (the main pane by default).</summary>
    public class Pane
    {
        internal Chart Chart;
        private AxisY _axisY;
        private Color _back = Color.Empty;

        public Pane() { Title = new Title(); }

        public AxisY AxisY
        {
            get
            {
                if (_axisY == null && Chart != null) _axisY = new AxisY(Chart) { Pane = this };
                return _axisY;
            }
        }

        public Title Title { get; }

        public Color BackColor { get { return _back; } set { _back = value; Chart?.Invalidate(); } }

        public Adornments.BackgroundBase Background { get; set; }

        internal void Attach(Chart chart)
        {
            Chart = chart;
            Title.OnChanged = chart.Invalidate;
        }
    }

    public class PaneCollection : IEnumerable
    {
        private readonly Chart _chart;
        internal readonly List<Pane> Items = new List<Pane>();
        internal PaneCollection(Chart chart) { _chart = chart; }
        public int Count => Items.Count;
        public Pane this[int i] => Items[i];

        public void Add(Pane p)
        {
            if (Items.Contains(p)) return;
            p.Attach(_chart);
            Items.Add(p);
            _chart.Invalidate();
        }

        /// <summary>Adds panes (the main pane, listed first by the designer, is kept
        /// once).</summary>
        public void AddRange(Pane[] panes)
        {
            foreach (var p in panes) Add(p);
        }

        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }
}

namespace ChartFX.WinForms.Adornments
{
    public enum GradientType { Vertical, Horizontal, VerticalCenter, HorizontalCenter, ForwardDiagonal, BackwardDiagonal }

    /// <summary>A background that the chart (or a pane) paints behind its content.</summary>
    public abstract class BackgroundBase
    {
        internal abstract void Paint(Graphics g, Rectangle r);
    }

    /// <summary>A gradient background through a list of colours.</summary>
    public class GradientBackground : BackgroundBase
    {
        private readonly List<Color> _colors = new List<Color> { SystemColors.Control, Color.White };

        public GradientBackground() { }

        public GradientBackground(GradientType type)
        {
            Type = type;
        }

        public GradientType Type { get; set; } = GradientType.Vertical;

        /// <summary>Gradient angle in degrees; overrides the type when set.</summary>
        public int Angle { get; set; } = -1;

        public Color ColorFrom { get { return _colors[0]; } set { _colors[0] = value; } }

        public Color ColorTo { get { return _colors[_colors.Count - 1]; } set { _colors[_colors.Count - 1] = value; } }

        /// <summary>The gradient's colours; writing past the end adds stops.</summary>
        public ColorList Colors => new ColorList(_colors);

        public class ColorList
        {
            private readonly List<Color> _list;
            internal ColorList(List<Color> list) { _list = list; }
            public int Count => _list.Count;

            public Color this[int i]
            {
                get { return _list[i]; }
                set
                {
                    while (_list.Count <= i) _list.Add(_list[_list.Count - 1]);
                    _list[i] = value;
                }
            }
        }

        internal override void Paint(Graphics g, Rectangle r)
        {
            if (r.Width <= 0 || r.Height <= 0) return;
            float angle;
            bool centre = false;
            if (Angle >= 0) angle = Angle;
            else
                switch (Type)
                {
                    case GradientType.Horizontal: angle = 0; break;
                    case GradientType.HorizontalCenter: angle = 0; centre = true; break;
                    case GradientType.VerticalCenter: angle = 90; centre = true; break;
                    case GradientType.ForwardDiagonal: angle = 45; break;
                    case GradientType.BackwardDiagonal: angle = 135; break;
                    default: angle = 90; break;
                }
            using (var b = new LinearGradientBrush(r, _colors[0], _colors[_colors.Count - 1], angle))
            {
                var cols = new List<Color>(_colors);
                if (centre)
                {
                    // Mirrored: the first colour at both edges, the last in the middle.
                    for (int i = _colors.Count - 2; i >= 0; i--) cols.Add(_colors[i]);
                }
                if (cols.Count > 2)
                {
                    var blend = new ColorBlend(cols.Count) { Colors = cols.ToArray(), Positions = new float[cols.Count] };
                    for (int i = 0; i < cols.Count; i++) blend.Positions[i] = (float)i / (cols.Count - 1);
                    b.InterpolationColors = blend;
                }
                g.FillRectangle(b, r);
            }
        }
    }
}
