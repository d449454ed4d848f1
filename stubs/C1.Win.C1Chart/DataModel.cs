// Stand-in for ComponentOne C1Chart (outside library, not served by any registry): chart groups,
// their data (series, data arrays, point styles) and the coordinate transforms between data and
// pixels. Written from the program's calls. Data arrays keep the values they are given (numbers or
// dates); a value that is missing or equals ChartData.Hole is not drawn.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

namespace C1.Win.C1Chart
{
    /// <summary>One column of a series (X, Y, Y1, ...): a growable list of values.</summary>
    public class ChartDataArray : IEnumerable
    {
        private readonly List<object> _values = new List<object>();
        private readonly ChartDataSeries _owner;
        private readonly bool _isPointData;

        internal ChartDataArray(ChartDataSeries owner, bool isPointData = false)
        {
            _owner = owner;
            _isPointData = isPointData;
        }

        /// <summary>Number of values; setting it grows (with empty slots) or cuts the array. On
        /// PointData it sets the length of every array of the series.</summary>
        public int Length
        {
            get { return _isPointData ? _owner.Length : _values.Count; }
            set
            {
                if (value < 0) throw new ArgumentOutOfRangeException(nameof(value));
                if (_isPointData)
                {
                    foreach (var a in _owner.ValueArrays) a.SetLength(value);
                }
                else
                {
                    SetLength(value);
                }
                Changed();
            }
        }

        internal void SetLength(int n)
        {
            if (n < _values.Count) _values.RemoveRange(n, _values.Count - n);
            while (_values.Count < n) _values.Add(null);
        }

        /// <summary>The value at an index; writing past the end grows the array. On PointData the
        /// item is the (X, Y) pair as a PointF.</summary>
        public object this[int index]
        {
            get
            {
                if (_isPointData)
                    return new PointF((float)ChartData.ToDouble(_owner.X[index]), (float)ChartData.ToDouble(_owner.Y[index]));
                if (index < 0) throw new ArgumentOutOfRangeException(nameof(index));
                return index < _values.Count ? _values[index] : null;
            }
            set
            {
                if (index < 0) throw new ArgumentOutOfRangeException(nameof(index));
                if (_isPointData)
                {
                    var p = (PointF)value;
                    _owner.X[index] = (double)p.X;
                    _owner.Y[index] = (double)p.Y;
                    return;
                }
                if (index >= _values.Count) SetLength(index + 1);
                _values[index] = value;
                Changed();
            }
        }

        public void Insert(int index, object value)
        {
            if (index > _values.Count) SetLength(index);
            _values.Insert(index, value);
            Changed();
        }

        public void RemoveAt(int index)
        {
            _values.RemoveAt(index);
            Changed();
        }

        public void Clear()
        {
            _values.Clear();
            Changed();
        }

        /// <summary>Replaces the values with those of an array (or any enumerable).</summary>
        public void CopyDataIn(object data)
        {
            _values.Clear();
            if (data is IEnumerable e && !(data is string))
                foreach (var v in e) _values.Add(v);
            else if (data != null)
                _values.Add(data);
            Changed();
        }

        /// <summary>Copies the values out as an array of the given element type.</summary>
        public Array CopyDataOut(Type elementType)
        {
            var arr = Array.CreateInstance(elementType, _values.Count);
            for (int i = 0; i < _values.Count; i++)
            {
                object v = _values[i];
                if (v == null) continue;
                if (elementType == typeof(DateTime) && !(v is DateTime)) v = DateTime.FromOADate(ChartData.ToDouble(v));
                else if (elementType == typeof(double) && v is DateTime d) v = d.ToOADate();
                else if (elementType != typeof(object)) v = Convert.ChangeType(v, elementType);
                arr.SetValue(v, i);
            }
            return arr;
        }

        public object[] CopyDataOut()
        {
            return _values.ToArray();
        }

        internal double GetDouble(int index)
        {
            return index < _values.Count ? ChartData.ToDouble(_values[index]) : double.NaN;
        }

        internal int Count => _values.Count;

        private void Changed()
        {
            _owner?.Changed();
        }

        public IEnumerator GetEnumerator()
        {
            return _values.GetEnumerator();
        }
    }

    /// <summary>One data series of a chart group.</summary>
    public class ChartDataSeries
    {
        internal ChartDataSeriesCollection Owner;
        private string _label = "";
        private SeriesDisplayEnum _display = SeriesDisplayEnum.Show;

        public ChartDataSeries()
        {
            X = new ChartDataArray(this);
            Y = new ChartDataArray(this);
            Y1 = new ChartDataArray(this);
            Y2 = new ChartDataArray(this);
            Y3 = new ChartDataArray(this);
            PointData = new ChartDataArray(this, true);
            LineStyle = new LineStyle(Changed);
            SymbolStyle = new SymbolStyle(Changed);
            FillStyle = new FillStyle(Changed);
        }

        public ChartDataArray X { get; }
        public ChartDataArray Y { get; }
        public ChartDataArray Y1 { get; }
        public ChartDataArray Y2 { get; }
        public ChartDataArray Y3 { get; }
        public ChartDataArray PointData { get; }

        internal IEnumerable<ChartDataArray> ValueArrays => new[] { X, Y, Y1, Y2, Y3 };

        /// <summary>The number of points: the longest of the series' arrays.</summary>
        public int Length
        {
            get
            {
                int n = 0;
                foreach (var a in ValueArrays) n = Math.Max(n, a.Count);
                return n;
            }
        }

        public string Label
        {
            get { return _label; }
            set { _label = value ?? ""; Changed(); }
        }

        public SeriesDisplayEnum Display
        {
            get { return _display; }
            set { _display = value; Changed(); }
        }

        public bool LegendEntry { get; set; } = true;

        public object Tag { get; set; }

        /// <summary>Raised after the series is drawn, with the Graphics it was drawn on.</summary>
        public event PostDrawSeriesEventHandler PostDraw;

        internal void RaisePostDraw(PostDrawSeriesEventArgs e) => PostDraw?.Invoke(this, e);

        public LineStyle LineStyle { get; private set; }
        public SymbolStyle SymbolStyle { get; private set; }

        public FillStyle FillStyle
        {
            get { return _fill; }
            set { _fill = value ?? new FillStyle(Changed); _fill.OnChanged = Changed; Changed(); }
        }
        private FillStyle _fill;

        internal void Changed()
        {
            Owner?.Owner?.Changed();
        }
    }

    /// <summary>The series of a chart group.</summary>
    public class ChartDataSeriesCollection : IEnumerable
    {
        private readonly List<ChartDataSeries> _list = new List<ChartDataSeries>();
        internal readonly ChartData Owner;

        internal ChartDataSeriesCollection(ChartData owner)
        {
            Owner = owner;
        }

        public int Count => _list.Count;

        public int Capacity { get { return _list.Capacity; } set { if (value >= _list.Count) _list.Capacity = value; } }

        public ChartDataSeries this[int index] => _list[index];

        public ChartDataSeries AddNewSeries()
        {
            var s = new ChartDataSeries();
            Add(s);
            return s;
        }

        public int Add(ChartDataSeries series)
        {
            series.Owner = this;
            int n = _list.Count;
            // A new series takes the next colour of the palette, as a fresh chart would give it.
            Color c = ChartPalette.Colors[n % ChartPalette.Colors.Length];
            if (!series.LineStyle.ColorSet) series.LineStyle.SetDefaultColor(c);
            if (!series.SymbolStyle.ColorSet) series.SymbolStyle.SetDefaultColor(c);
            if (!series.FillStyle.Color1Set) series.FillStyle.SetDefaultColor(c);
            if (!series.SymbolStyle.ShapeSet) series.SymbolStyle.SetDefaultShape(ChartPalette.Shapes[n % ChartPalette.Shapes.Length]);
            _list.Add(series);
            Owner.Changed();
            return n;
        }

        public void Insert(int index, ChartDataSeries series)
        {
            series.Owner = this;
            _list.Insert(index, series);
            Owner.Changed();
        }

        public void RemoveAt(int index)
        {
            _list[index].Owner = null;
            _list.RemoveAt(index);
            Owner.Changed();
        }

        public void Remove(ChartDataSeries series)
        {
            int i = _list.IndexOf(series);
            if (i >= 0) RemoveAt(i);
        }

        public int IndexOf(ChartDataSeries series) => _list.IndexOf(series);

        public bool Contains(ChartDataSeries series) => _list.Contains(series);

        public void Clear()
        {
            foreach (var s in _list) s.Owner = null;
            _list.Clear();
            Owner.Changed();
        }

        public IEnumerator GetEnumerator() => _list.GetEnumerator();
    }

    /// <summary>The data of a chart group: its series, point styles and the hole value.</summary>
    public class ChartData
    {
        internal readonly ChartGroup Group;

        internal ChartData(ChartGroup group)
        {
            Group = group;
            SeriesList = new ChartDataSeriesCollection(this);
            PointStylesList = new PointStylesCollection(this);
        }

        public ChartDataSeriesCollection SeriesList { get; }

        public PointStylesCollection PointStylesList { get; }

        public Highlight HighLight { get; } = new Highlight();

        public ChartDataSeries this[int index] => SeriesList[index];

        /// <summary>A value that marks a missing point; such points are not drawn.</summary>
        public object Hole { get; set; } = double.MaxValue;

        internal bool IsHole(object v)
        {
            if (v == null) return true;
            double d = ToDouble(v);
            if (double.IsNaN(d)) return true;
            return Hole != null && d == ToDouble(Hole);
        }

        internal void Changed()
        {
            Group?.Changed();
        }

        /// <summary>Numbers as doubles, dates as OLE automation dates; anything else as NaN.</summary>
        internal static double ToDouble(object v)
        {
            switch (v)
            {
                case null: return double.NaN;
                case double d: return d;
                case float f: return f;
                case DateTime dt: return dt.ToOADate();
                case TimeSpan ts: return ts.TotalDays;
                case string s:
                    double r;
                    return double.TryParse(s, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out r) ? r : double.NaN;
                case IConvertible c:
                    try { return c.ToDouble(System.Globalization.CultureInfo.InvariantCulture); }
                    catch (Exception) { return double.NaN; }
                default: return double.NaN;
            }
        }
    }

    /// <summary>Bar settings of a group.</summary>
    public class BarSettings
    {
        private readonly ChartGroup _g;
        private int _width = 60;
        internal BarSettings(ChartGroup g) { _g = g; }

        /// <summary>Bar width as a percentage (0..100) of the space for one point.</summary>
        public int Width
        {
            get { return _width; }
            set { _width = Math.Max(1, Math.Min(100, value)); _g.Changed(); }
        }
    }

    /// <summary>One chart group: a chart type, its data, and the transforms of its axes.</summary>
    public class ChartGroup
    {
        internal readonly C1Chart Chart;
        internal readonly int Index;
        private Chart2DTypeEnum _type = Chart2DTypeEnum.XYPlot;

        internal ChartGroup(C1Chart chart, int index)
        {
            Chart = chart;
            Index = index;
            ChartData = new ChartData(this);
            Bar = new BarSettings(this);
            Gantt = new BarSettings(this);
        }

        public ChartData ChartData { get; }

        public Chart2DTypeEnum ChartType
        {
            get { return _type; }
            set { _type = value; Changed(); }
        }

        public BarSettings Bar { get; }

        public BarSettings Gantt { get; }

        public string Name { get; set; }

        public bool Visible { get; set; } = true;

        public bool Stacked { get; set; }

        public bool Use3D { get; set; }

        internal void Changed()
        {
            Chart?.DataChanged();
        }

        internal Axis YAxis => Index == 0 ? Chart.ChartArea.AxisY : Chart.ChartArea.AxisY2;

        internal bool IsBarLike => _type == Chart2DTypeEnum.Bar || _type == Chart2DTypeEnum.Gantt;

        /// <summary>The X value of a point: its X entry, or for bars without X its index; for
        /// Gantt the series index.</summary>
        internal double XValue(int series, int point)
        {
            var s = ChartData.SeriesList[series];
            // A Gantt series is one row of bars, at the series' index.
            if (_type == Chart2DTypeEnum.Gantt) return series;
            if (s.X.Count > point) return s.X.GetDouble(point);
            return IsBarLike ? point : double.NaN;
        }

        /// <summary>The pixel location of a data coordinate, with the group's axes.</summary>
        public bool DataCoordToCoord(double x, double y, ref int pixX, ref int pixY)
        {
            var p = Chart.DataToPixel(x, y, YAxis);
            if (double.IsNaN(p.X) || double.IsNaN(p.Y) || double.IsInfinity(p.X) || double.IsInfinity(p.Y)) return false;
            pixX = (int)Math.Round(p.X);
            pixY = (int)Math.Round(p.Y);
            return true;
        }

        /// <summary>The data coordinate of a pixel; false when the pixel is outside the plot
        /// area.</summary>
        public bool CoordToDataCoord(int pixX, int pixY, ref double x, ref double y)
        {
            var plot = Chart.PlotRectangle;
            var d = Chart.PixelToData(pixX, pixY, YAxis);
            x = d.X;
            y = d.Y;
            return plot.Contains(pixX, pixY);
        }

        public bool CoordToDataCoord(int pixX, int pixY, ref float x, ref float y)
        {
            double dx = 0, dy = 0;
            bool r = CoordToDataCoord(pixX, pixY, ref dx, ref dy);
            x = (float)dx;
            y = (float)dy;
            return r;
        }

        /// <summary>The pixel location of a data point.</summary>
        public bool DataIndexToCoord(int series, int point, ref int pixX, ref int pixY)
        {
            if (series < 0 || series >= ChartData.SeriesList.Count) return false;
            var s = ChartData.SeriesList[series];
            if (point < 0 || point >= s.Length || ChartData.IsHole(s.Y[point])) return false;
            return DataCoordToCoord(XValue(series, point), s.Y.GetDouble(point), ref pixX, ref pixY);
        }

        /// <summary>The rectangle a bar or Gantt bar occupies; empty for other points.</summary>
        public Rectangle DataIndexToRect(int series, int point)
        {
            RectangleF r = Chart.BarRectangle(this, series, point);
            if (r.IsEmpty) return Rectangle.Empty;
            return Rectangle.Round(r);
        }

        /// <summary>Finds the point nearest to a pixel. The distance is measured along X, along Y
        /// or both, as the focus says; for bars a pixel inside a bar counts as distance 0.
        /// Returns false when the group holds no drawable point.</summary>
        public bool CoordToDataIndex(int pixX, int pixY, CoordinateFocusEnum focus, ref int series, ref int point, ref int distance)
        {
            int bestS = -1, bestP = -1;
            double best = double.MaxValue, bestTie = double.MaxValue;
            var list = ChartData.SeriesList;
            for (int s = 0; s < list.Count; s++)
            {
                var ser = list[s];
                if (ser.Display == SeriesDisplayEnum.Hide) continue;
                for (int p = 0; p < ser.Length; p++)
                {
                    double dist, tie;
                    if (IsBarLike)
                    {
                        var r = Chart.BarRectangle(this, s, p);
                        if (r.IsEmpty) continue;
                        double dx = pixX < r.Left ? r.Left - pixX : (pixX > r.Right ? pixX - r.Right : 0);
                        double dy = pixY < r.Top ? r.Top - pixY : (pixY > r.Bottom ? pixY - r.Bottom : 0);
                        dist = Distance(dx, dy, focus);
                        tie = Math.Sqrt(dx * dx + dy * dy);
                    }
                    else
                    {
                        if (ChartData.IsHole(ser.Y[p])) continue;
                        var c = Chart.DataToPixel(XValue(s, p), ser.Y.GetDouble(p), YAxis);
                        if (double.IsNaN(c.X) || double.IsNaN(c.Y)) continue;
                        dist = Distance(pixX - c.X, pixY - c.Y, focus);
                        tie = Math.Sqrt((pixX - c.X) * (pixX - c.X) + (pixY - c.Y) * (pixY - c.Y));
                    }
                    // Equal distances along the focus are decided by the distance in the plane.
                    if (dist < best || (dist == best && tie < bestTie))
                    {
                        best = dist;
                        bestTie = tie;
                        bestS = s;
                        bestP = p;
                    }
                }
            }
            if (bestS < 0) return false;
            series = bestS;
            point = bestP;
            distance = (int)Math.Round(Math.Min(best, int.MaxValue));
            return true;
        }

        private double Distance(double dx, double dy, CoordinateFocusEnum focus)
        {
            // Along the chart's inverted axes the roles of the screen directions swap.
            bool inv = Chart.ChartArea.Inverted;
            switch (focus)
            {
                case CoordinateFocusEnum.XCoord: return Math.Abs(inv ? dy : dx);
                case CoordinateFocusEnum.YCoord: return Math.Abs(inv ? dx : dy);
                default: return Math.Sqrt(dx * dx + dy * dy);
            }
        }
    }

    /// <summary>The two groups of a chart: Group0 is plotted against AxisY, Group1 against
    /// AxisY2.</summary>
    public class ChartGroups : IEnumerable
    {
        private readonly ChartGroup[] _groups;

        internal ChartGroups(C1Chart chart)
        {
            _groups = new[] { new ChartGroup(chart, 0), new ChartGroup(chart, 1) };
            _groups[0].Name = "Group1";
            _groups[1].Name = "Group2";
        }

        public ChartGroup Group0 => _groups[0];
        public ChartGroup Group1 => _groups[1];
        public int Count => _groups.Length;
        public ChartGroup this[int index] => _groups[index];
        public IEnumerator GetEnumerator() => _groups.GetEnumerator();
    }

    /// <summary>Highlighting of the point or bar under the mouse: when Enabled (or any of its
    /// styles is set) the chart draws the point under the cursor with these styles.</summary>
    public class Highlight
    {
        private bool? _enabled;
        public bool Enabled { get { return _enabled ?? (FillStyle.AnySet); } set { _enabled = value; } }
        public HighlightActivationEnum Activation { get; set; } = HighlightActivationEnum.OnMouseOver;
        public DataAppearanceEnum Appearance { get; set; } = DataAppearanceEnum.ColorAndTransparency;
        public FillStyle FillStyle { get; } = new FillStyle();
        public LineStyle LineStyle { get; } = new LineStyle();
        public SymbolStyle SymbolStyle { get; } = new SymbolStyle();
    }

    /// <summary>A style that replaces the series style for the points it selects: a given point
    /// (SeriesIndex/PointIndex), all points, clicked points, or the points its Select handler
    /// accepts.</summary>
    public class PointStyle
    {
        internal PointStylesCollection Owner;
        internal readonly HashSet<long> Clicked = new HashSet<long>();

        public PointStyle()
        {
            LineStyle = new LineStyle(Changed);
            SymbolStyle = new SymbolStyle(Changed);
            FillStyle = new FillStyle(Changed);
        }

        public LineStyle LineStyle { get; }
        public SymbolStyle SymbolStyle { get; }
        public FillStyle FillStyle { get; }
        public PointStyleSelectionEnum Selection { get; set; } = PointStyleSelectionEnum.Custom;
        public int SeriesIndex { get; set; } = -1;
        public int PointIndex { get; set; } = -1;
        public string Name { get; set; }
        public string Label { get; set; }
        public bool LegendEntry { get; set; }

        public event PointStyleSelectEventHandler Select;

        internal bool HasSelectHandler => Select != null;

        /// <summary>Whether the style applies to a point while the chart is drawn.</summary>
        internal bool AppliesTo(int series, int point)
        {
            if ((Selection & PointStyleSelectionEnum.Click) != 0)
                return Clicked.Contains(Key(series, point));
            if (Select != null)
            {
                var e = new PointStyleSelectEventArgs(series, point);
                Select(this, e);
                return e.Selected;
            }
            if ((Selection & PointStyleSelectionEnum.All) != 0) return true;
            if (SeriesIndex >= 0 && SeriesIndex != series) return false;
            if (PointIndex >= 0 && PointIndex != point) return false;
            return SeriesIndex >= 0 || PointIndex >= 0;
        }

        /// <summary>A click on a point selects it (when the handler, if any, agrees) and
        /// deselects the points clicked before.</summary>
        internal void OnClick(int series, int point)
        {
            Clicked.Clear();
            if (series < 0) return;
            bool sel = true;
            if (Select != null)
            {
                var e = new PointStyleSelectEventArgs(series, point);
                Select(this, e);
                sel = e.Selected;
            }
            if (sel) Clicked.Add(Key(series, point));
        }

        internal static long Key(int s, int p) => ((long)s << 32) | (uint)p;

        private void Changed()
        {
            Owner?.Owner.Changed();
        }
    }

    public class PointStylesCollection : IEnumerable
    {
        private readonly List<PointStyle> _list = new List<PointStyle>();
        internal readonly ChartData Owner;

        internal PointStylesCollection(ChartData owner) { Owner = owner; }

        public int Count => _list.Count;

        public PointStyle this[int index] => _list[index];

        public int Add(PointStyle style)
        {
            style.Owner = this;
            _list.Add(style);
            Owner.Changed();
            return _list.Count - 1;
        }

        public PointStyle AddNewPointStyle()
        {
            var ps = new PointStyle();
            Add(ps);
            return ps;
        }

        public void Remove(PointStyle style)
        {
            if (_list.Remove(style)) Owner.Changed();
        }

        public void RemoveAt(int index)
        {
            _list.RemoveAt(index);
            Owner.Changed();
        }

        public void Clear()
        {
            _list.Clear();
            Owner.Changed();
        }

        internal List<PointStyle> Items => _list;

        public IEnumerator GetEnumerator() => _list.GetEnumerator();
    }

    internal static class ChartPalette
    {
        public static readonly Color[] Colors =
        {
            Color.DarkBlue, Color.DarkRed, Color.DarkGreen, Color.DarkOrange, Color.DarkViolet,
            Color.DarkCyan, Color.Olive, Color.Maroon, Color.SteelBlue, Color.DeepPink
        };

        public static readonly SymbolShapeEnum[] Shapes =
        {
            SymbolShapeEnum.Box, SymbolShapeEnum.Dot, SymbolShapeEnum.Tri, SymbolShapeEnum.Diamond,
            SymbolShapeEnum.Star, SymbolShapeEnum.Cross, SymbolShapeEnum.InvertedTri
        };
    }
}
