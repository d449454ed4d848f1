// Stand-in for ComponentOne C1Chart (outside library, not served by any registry): the chart
// area, its plot area with alarm zones, and the axes (range, scrolling, annotation, value labels,
// grid lines). Written from the program's calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;

namespace C1.Win.C1Chart
{
    /// <summary>The region of the chart that holds the plot and the axes.</summary>
    public class Area
    {
        internal readonly C1Chart Chart;
        private bool _inverted;
        internal Size? UserSize;
        internal Point? UserLocation;

        internal Area(C1Chart chart)
        {
            Chart = chart;
            Style = new Style { OnChanged = chart.Relayout };
            PlotArea = new PlotArea(chart);
            AxisX = new Axis(chart, AxisIdEnum.X) { Compass = CompassEnum.South };
            AxisY = new Axis(chart, AxisIdEnum.Y) { Compass = CompassEnum.West };
            AxisY2 = new Axis(chart, AxisIdEnum.Y2) { Compass = CompassEnum.East };
            Margins = new Margins(chart);
        }

        public Axis AxisX { get; }
        public Axis AxisY { get; }
        public Axis AxisY2 { get; }
        public PlotArea PlotArea { get; }
        public Style Style { get; }
        public Margins Margins { get; }
        public bool Visible { get; set; } = true;

        /// <summary>True swaps the axes: X runs vertically and Y horizontally.</summary>
        public bool Inverted
        {
            get { return _inverted; }
            set { _inverted = value; Chart.Relayout(); }
        }

        public Size Size
        {
            get { return Chart.AreaRectangle.Size; }
            set { UserSize = value; Chart.Relayout(); }
        }

        public Point Location
        {
            get { return Chart.AreaRectangle.Location; }
            set { UserLocation = value; Chart.Relayout(); }
        }

        /// <summary>Goes back to the automatic size and position.</summary>
        public void ResetSizeDefault()
        {
            UserSize = null;
            UserLocation = null;
            Chart.Relayout();
        }

        internal Axis AxisById(AxisIdEnum id) => id == AxisIdEnum.X ? AxisX : id == AxisIdEnum.Y ? AxisY : AxisY2;
    }

    public class Margins
    {
        private readonly C1Chart _chart;
        private int _l = 4, _t = 4, _r = 8, _b = 4;
        internal Margins(C1Chart chart) { _chart = chart; }
        public int Left { get { return _l; } set { _l = value; _chart.Relayout(); } }
        public int Top { get { return _t; } set { _t = value; _chart.Relayout(); } }
        public int Right { get { return _r; } set { _r = value; _chart.Relayout(); } }
        public int Bottom { get { return _b; } set { _b = value; _chart.Relayout(); } }
    }

    /// <summary>The rectangle in which the data are plotted.</summary>
    public class PlotArea
    {
        private readonly C1Chart _chart;
        internal PlotArea(C1Chart chart)
        {
            _chart = chart;
            AlarmZones = new AlarmZonesCollection(chart);
            Style = new Style { OnChanged = chart.Relayout };
        }

        public AlarmZonesCollection AlarmZones { get; }
        public Style Style { get; }

        public Color BackColor
        {
            get { return Style.BackColor; }
            set { Style.BackColor = value; }
        }

        /// <summary>Location of the plot area in the chart's client coordinates.</summary>
        public Point Location => _chart.PlotRectangle.Location;

        public Size Size => _chart.PlotRectangle.Size;
    }

    /// <summary>A shaded region of the plot area given in data coordinates: Near/Far along X,
    /// Lower/Upper along Y.</summary>
    public class AlarmZone
    {
        internal AlarmZonesCollection Owner;
        private double _near, _far, _lower, _upper;
        private Color _back = Color.FromArgb(64, Color.Red), _fore = Color.Black;
        private bool _visible = true;
        private AlarmZoneShapeEnum _shape = AlarmZoneShapeEnum.Rectangle;
        private string _name = "";

        public string Name { get { return _name; } set { _name = value ?? ""; Changed(); } }
        public double NearExtent { get { return _near; } set { _near = value; Changed(); } }
        public double FarExtent { get { return _far; } set { _far = value; Changed(); } }
        public double LowerExtent { get { return _lower; } set { _lower = value; Changed(); } }
        public double UpperExtent { get { return _upper; } set { _upper = value; Changed(); } }
        public Color BackColor { get { return _back; } set { _back = value; Changed(); } }
        public Color ForeColor { get { return _fore; } set { _fore = value; Changed(); } }
        public bool Visible { get { return _visible; } set { _visible = value; Changed(); } }
        public AlarmZoneShapeEnum Shape { get { return _shape; } set { _shape = value; Changed(); } }
        public int GroupIndex { get; set; }

        /// <summary>The zone in client pixels, clipped to the plot area; CompleteSpan zones cover
        /// the whole plot height (width when inverted).</summary>
        internal RectangleF PixelBounds(C1Chart chart)
        {
            var plot = chart.PlotRectangle;
            var yAxis = GroupIndex == 1 ? chart.ChartArea.AxisY2 : chart.ChartArea.AxisY;
            var p1 = chart.DataToPixel(_near, _lower, yAxis);
            var p2 = chart.DataToPixel(_far, _upper, yAxis);
            var r = RectangleF.FromLTRB(Math.Min(p1.X, p2.X), Math.Min(p1.Y, p2.Y), Math.Max(p1.X, p2.X), Math.Max(p1.Y, p2.Y));
            if (_shape == AlarmZoneShapeEnum.CompleteSpan)
            {
                if (chart.ChartArea.Inverted) r = RectangleF.FromLTRB(plot.Left, r.Top, plot.Right, r.Bottom);
                else r = RectangleF.FromLTRB(r.Left, plot.Top, r.Right, plot.Bottom);
            }
            r.Intersect(plot);
            return r;
        }

        private void Changed()
        {
            Owner?.Chart.Invalidate();
        }
    }

    public class AlarmZonesCollection : IEnumerable
    {
        internal readonly C1Chart Chart;
        private readonly List<AlarmZone> _list = new List<AlarmZone>();

        internal AlarmZonesCollection(C1Chart chart) { Chart = chart; }

        public int Count => _list.Count;
        public AlarmZone this[int index] => _list[index];

        public AlarmZone AddNewZone()
        {
            var z = new AlarmZone();
            Add(z);
            return z;
        }

        public int Add(AlarmZone zone)
        {
            zone.Owner = this;
            _list.Add(zone);
            Chart.Invalidate();
            return _list.Count - 1;
        }

        public void Remove(AlarmZone zone)
        {
            _list.Remove(zone);
            Chart.Invalidate();
        }

        public void RemoveAt(int index)
        {
            _list.RemoveAt(index);
            Chart.Invalidate();
        }

        public void Clear()
        {
            _list.Clear();
            Chart.Invalidate();
        }

        /// <summary>The topmost visible zone that contains a client pixel, or null.</summary>
        public AlarmZone AlarmZoneAtCoord(int x, int y)
        {
            for (int i = _list.Count - 1; i >= 0; i--)
            {
                var z = _list[i];
                if (!z.Visible) continue;
                var r = z.PixelBounds(Chart);
                if (r.Width > 0 && r.Height > 0 && r.Contains(x, y)) return z;
            }
            return null;
        }

        public IEnumerator GetEnumerator() => _list.GetEnumerator();
    }

    /// <summary>A text shown on an axis at a given value.</summary>
    public class ValueLabel
    {
        internal ValueLabelsCollection Owner;
        private string _text = "";
        private double _value;

        public ValueLabel() { }

        public string Text { get { return _text; } set { _text = value ?? ""; Owner?.Axis.Changed(); } }

        public double NumericValue { get { return _value; } set { _value = value; Owner?.Axis.Changed(); } }

        public DateTime DateTimeValue
        {
            get { return DateTime.FromOADate(_value); }
            set { NumericValue = value.ToOADate(); }
        }

        public object Value
        {
            get { return _value; }
            set { NumericValue = ChartData.ToDouble(value); }
        }

        public Color Color { get; set; } = Color.Empty;

        /// <summary>Draws a grid line across the plot area at the label's value.</summary>
        public bool GridLine { get; set; }

        /// <summary>Where the label was last drawn, in client pixels (empty when not
        /// shown).</summary>
        public Rectangle Rectangle { get; internal set; }
    }

    public class ValueLabelsCollection : IEnumerable
    {
        internal readonly Axis Axis;
        private readonly List<ValueLabel> _list = new List<ValueLabel>();

        internal ValueLabelsCollection(Axis axis) { Axis = axis; }

        public int Count => _list.Count;
        public ValueLabel this[int index] => _list[index];

        public int Add(ValueLabel label)
        {
            label.Owner = this;
            _list.Add(label);
            Axis.Changed();
            return _list.Count - 1;
        }

        public ValueLabel AddNewLabel()
        {
            var v = new ValueLabel();
            Add(v);
            return v;
        }

        /// <summary>Adds a label with a text at a value (a number or a date).</summary>
        public ValueLabel Add(object value, string text)
        {
            var v = new ValueLabel { Value = value, Text = text };
            Add(v);
            return v;
        }

        public void Remove(ValueLabel label)
        {
            _list.Remove(label);
            Axis.Changed();
        }

        public void Clear()
        {
            _list.Clear();
            Axis.Changed();
        }

        public IEnumerator GetEnumerator() => _list.GetEnumerator();
    }

    /// <summary>The scroll bar of an axis: Min/Max bound the scrollable range, Scale is the
    /// visible fraction of it (1 = all) and Value the centre of the visible window.</summary>
    public class AxisScrollBar
    {
        private readonly Axis _axis;
        private double _min = double.NaN, _max = double.NaN, _scale = 1;
        private bool _visible;

        internal AxisScrollBar(Axis axis) { _axis = axis; }

        public bool Visible { get { return _visible; } set { _visible = value; _axis.Chart.Relayout(); } }

        public ScrollBarAppearanceEnum Appearance { get; set; } = ScrollBarAppearanceEnum.Normal;

        public int Size { get; set; } = 12;

        public bool Buttons { get; set; } = true;

        public double Min
        {
            get { return double.IsNaN(_min) ? _axis.AutoRange().Item1 : _min; }
            set { double c = Value; _min = value; SetView(c, _scale); }
        }

        public double Max
        {
            get { return double.IsNaN(_max) ? _axis.AutoRange().Item2 : _max; }
            set { double c = Value; _max = value; SetView(c, _scale); }
        }

        /// <summary>The shown part of the scroll range (0..1].</summary>
        public double Scale
        {
            get
            {
                double range = Max - Min;
                if (_axis.IsAuto || !(range > 0)) return _scale;
                return Math.Max(0.001, Math.Min(1, (_axis.Max - _axis.Min) / range));
            }
            set
            {
                if (double.IsNaN(value)) return;
                SetView(Value, Math.Max(0.001, Math.Min(1, value)));
            }
        }

        /// <summary>The centre of the shown window.</summary>
        public double Value
        {
            get { return (_axis.Min + _axis.Max) / 2; }
            set { SetView(value, Scale); }
        }

        private void SetView(double centre, double scale)
        {
            _scale = scale;
            double lo = Min, hi = Max;
            if (double.IsNaN(lo) || double.IsNaN(hi) || hi <= lo) { _axis.Chart.Relayout(); return; }
            double w = (hi - lo) * scale;
            if (double.IsNaN(centre)) centre = (lo + hi) / 2;
            centre = Math.Max(lo + w / 2, Math.Min(hi - w / 2, centre));
            _axis.SetWindow(centre - w / 2, centre + w / 2);
        }

        /// <summary>Sets the scroll range without moving the window (NaN leaves a bound
        /// automatic).</summary>
        internal void SetRange(double min, double max)
        {
            _min = min;
            _max = max;
        }

        /// <summary>Moves the window so that it starts at a given value (used by dragging).</summary>
        internal void ScrollTo(double windowMin)
        {
            double w = _axis.Max - _axis.Min;
            Value = windowMin + w / 2;
        }
    }

    /// <summary>An axis of the chart area.</summary>
    public class Axis
    {
        internal readonly C1Chart Chart;
        internal readonly AxisIdEnum Id;
        private double _min, _max;
        private bool _autoMin = true, _autoMax = true, _autoMajor = true, _autoMinor = true;
        private double _unitMajor, _unitMinor;
        private bool _reversed, _visible = true;
        private string _text = "";
        private FormatEnum _anno = FormatEnum.NumericGeneral;
        private string _annoString = "";
        private AnnotationMethodEnum _annoMethod = AnnotationMethodEnum.Values;
        private CompassEnum _compass;
        private Font _font;
        private Color _fore = Color.Empty;

        internal Axis(C1Chart chart, AxisIdEnum id)
        {
            Chart = chart;
            Id = id;
            GridMajor = new ChartGridStyle { OnChanged = Changed };
            GridMinor = new ChartGridStyle { OnChanged = Changed, Pattern = LinePatternEnum.Dot, Color = Color.Gainsboro };
            ScrollBar = new AxisScrollBar(this);
            ValueLabels = new ValueLabelsCollection(this);
            Style = new Style { OnChanged = Changed };
            if (id == AxisIdEnum.Y2) _visible = false;
        }

        public ChartGridStyle GridMajor { get; }
        public ChartGridStyle GridMinor { get; }
        public AxisScrollBar ScrollBar { get; }
        public ValueLabelsCollection ValueLabels { get; }
        public Style Style { get; }

        /// <summary>Lower end of the shown range (automatic from the data until set).</summary>
        public double Min
        {
            get { return _autoMin ? AutoRange().Item1 : _min; }
            set { _min = value; _autoMin = false; Changed(); }
        }

        public double Max
        {
            get { return _autoMax ? AutoRange().Item2 : _max; }
            set { _max = value; _autoMax = false; Changed(); }
        }

        public bool AutoMin { get { return _autoMin; } set { _autoMin = value; Changed(); } }

        internal bool IsAuto => _autoMin && _autoMax;
        public bool AutoMax { get { return _autoMax; } set { _autoMax = value; Changed(); } }

        public void SetMinMax(object min, object max)
        {
            _min = ChartData.ToDouble(min);
            _max = ChartData.ToDouble(max);
            _autoMin = double.IsNaN(_min);
            _autoMax = double.IsNaN(_max);
            Changed();
        }

        internal void SetWindow(double min, double max)
        {
            _min = min;
            _max = max;
            _autoMin = _autoMax = false;
            Changed();
        }

        public double UnitMajor
        {
            get
            {
                if (!_autoMajor) return _unitMajor;
                double step = NiceStep(Max - Min, 6);
                // Bars and Gantt rows sit on whole numbers of the X axis.
                return Id == AxisIdEnum.X && Chart.HasBarLikeGroup ? Math.Max(1, step) : step;
            }
            set { _unitMajor = value; _autoMajor = false; Changed(); }
        }

        public double UnitMinor
        {
            get { return _autoMinor ? UnitMajor / 2 : _unitMinor; }
            set { _unitMinor = value; _autoMinor = false; Changed(); }
        }

        public bool AutoMajor { get { return _autoMajor; } set { _autoMajor = value; Changed(); } }
        public bool AutoMinor { get { return _autoMinor; } set { _autoMinor = value; Changed(); } }

        public bool Reversed { get { return _reversed; } set { _reversed = value; Changed(); } }
        public bool Visible { get { return _visible; } set { _visible = value; Changed(); } }

        /// <summary>Axis title.</summary>
        public string Text { get { return _text; } set { _text = value ?? ""; Changed(); } }

        public FormatEnum AnnoFormat { get { return _anno; } set { _anno = value; Changed(); } }

        /// <summary>The .NET format string the annotations use (set it for a manual
        /// format).</summary>
        public string AnnoFormatString
        {
            get { return string.IsNullOrEmpty(_annoString) ? FormatStringFor(_anno) : _annoString; }
            set
            {
                _annoString = value ?? "";
                if (!string.IsNullOrEmpty(_annoString) && _anno == FormatEnum.NumericGeneral) _anno = FormatEnum.NumericManual;
                Changed();
            }
        }

        public AnnotationMethodEnum AnnoMethod { get { return _annoMethod; } set { _annoMethod = value; Changed(); } }

        public CompassEnum Compass { get { return _compass; } set { _compass = value; Changed(); } }

        /// <summary>Angle of the annotation text in degrees (0 = horizontal).</summary>
        public int AnnotationRotation { get { return _annoRot; } set { _annoRot = value; Changed(); } }
        private int _annoRot;

        public bool NoAnnoOverlap { get; set; } = true;

        public TickMarksEnum TickMajor { get; set; } = TickMarksEnum.Outside;
        public TickMarksEnum TickMinor { get; set; } = TickMarksEnum.None;

        public Font Font
        {
            get { return _font ?? Style.Font ?? Chart.Font; }
            set { _font = value; Changed(); }
        }

        public Color ForeColor
        {
            get { return _fore.IsEmpty ? Style.ForeOr(Chart.ForeColor) : _fore; }
            set { _fore = value; Changed(); }
        }

        public object Origin { get; set; }

        internal void Changed()
        {
            Chart.Relayout();
        }

        /// <summary>The range of the data plotted against this axis, padded to round
        /// steps.</summary>
        internal Tuple<double, double> AutoRange()
        {
            var r = Chart.DataRange(Id);
            double lo = r.Item1, hi = r.Item2;
            if (double.IsNaN(lo) || double.IsNaN(hi)) { lo = 0; hi = 10; }
            if (hi == lo) { lo -= 1; hi += 1; }
            bool isBarsX = Id == AxisIdEnum.X && Chart.HasBarLikeGroup;
            if (isBarsX) return Tuple.Create(lo - 0.5, hi + 0.5);
            double step = NiceStep(hi - lo, 6);
            double nlo = Math.Floor(lo / step) * step, nhi = Math.Ceiling(hi / step) * step;
            if (Id != AxisIdEnum.X && Chart.HasBarLikeGroupOn(Id) && lo >= 0) nlo = Math.Min(0, nlo);
            return Tuple.Create(nlo, nhi);
        }

        internal static double NiceStep(double span, int count)
        {
            if (!(span > 0) || double.IsInfinity(span)) return 1;
            double raw = span / count;
            double mag = Math.Pow(10, Math.Floor(Math.Log10(raw)));
            double n = raw / mag;
            double nice = n < 1.5 ? 1 : n < 3 ? 2 : n < 7 ? 5 : 10;
            return nice * mag;
        }

        internal static string FormatStringFor(FormatEnum f)
        {
            switch (f)
            {
                case FormatEnum.NumericPercent:
                case FormatEnum.NumericPercentage: return "P0";
                case FormatEnum.NumericCurrency: return "C";
                case FormatEnum.DateShort: return "d";
                case FormatEnum.DateLong: return "D";
                case FormatEnum.FullDateTime: return "g";
                default: return "G";
            }
        }

        /// <summary>The annotation text of a value; a percent axis without a format string of its own
        /// shows as many decimals as its annotation step needs.</summary>
        internal string Format(double v, double step = 0)
        {
            string fmt = AnnoFormatString;
            if (fmt == "P0" && string.IsNullOrEmpty(_annoString) && step > 0)
                fmt = "P" + Math.Max(0, (int)Math.Ceiling(-Math.Log10(step * 100) - 1e-9));
            bool isDate = _anno == FormatEnum.DateShort || _anno == FormatEnum.DateLong || _anno == FormatEnum.FullDateTime || _anno == FormatEnum.DateManual;
            try
            {
                if (isDate)
                {
                    if (v < -657434 || v > 2958465) return "";
                    return DateTime.FromOADate(v).ToString(fmt, CultureInfo.CurrentCulture);
                }
                if (_anno == FormatEnum.NumericGeneral && string.IsNullOrEmpty(_annoString))
                    return Math.Round(v, 12).ToString("G6", CultureInfo.CurrentCulture);
                return v.ToString(fmt, CultureInfo.CurrentCulture);
            }
            catch (FormatException)
            {
                return v.ToString(CultureInfo.CurrentCulture);
            }
        }
    }
}
