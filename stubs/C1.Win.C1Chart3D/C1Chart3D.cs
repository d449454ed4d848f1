// Stand-in for ComponentOne C1Chart3D (outside library, not served by any registry): a 3D point
// chart control. It projects the point series of its first group into a rotatable view box
// (rotation about X, Y and Z in degrees), draws the box with annotated axes, titles, optional
// grid planes, drop lines to the floor, point labels, and the points as shaded symbols ordered by
// depth; it converts data to pixels and finds the point under a pixel; and the mouse rotates,
// zooms, scales and translates the view as the interaction settings say. Written from the
// program's calls. The PropBag is kept as given (its 3D form is not read).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Globalization;
using System.Windows.Forms;

namespace C1.Win.C1Chart3D
{
    public enum FormatEnum { General, NumericGeneral, User0 }

    public enum View3DEnum { Front, Back, Left, Right, Top, Bottom }

    public enum SymbolShapeEnum { None, Box, Dot, Sphere, Tri, Diamond }

    public enum AttachMethodEnum { Coordinate, DataCoordinate, DataIndex }

    public delegate void RotateEventHandler(object sender, RotateEventArgs e);

    /// <summary>Raised after the view was rotated (by the mouse or in code).</summary>
    public class RotateEventArgs : EventArgs
    {
        public RotateEventArgs(double rotationX, double rotationY, double rotationZ)
        {
            RotationX = rotationX;
            RotationY = rotationY;
            RotationZ = rotationZ;
        }

        public double RotationX { get; }
        public double RotationY { get; }
        public double RotationZ { get; }
    }

    /// <summary>A data point.</summary>
    public struct Chart3DPoint
    {
        public Chart3DPoint(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
    }

    public class Chart3DSymbolStyle
    {
        internal Action OnChanged;
        private Color _color = Color.SteelBlue;
        private SymbolShapeEnum _shape = SymbolShapeEnum.Box;
        private int _size = 5;
        public Color Color { get { return _color; } set { _color = value; OnChanged?.Invoke(); } }
        public SymbolShapeEnum Shape { get { return _shape; } set { _shape = value; OnChanged?.Invoke(); } }
        public int Size { get { return _size; } set { _size = value; OnChanged?.Invoke(); } }
    }

    public class Chart3DStyle
    {
        internal Chart3DStyle(Action changed)
        {
            SymbolStyle = new Chart3DSymbolStyle { OnChanged = changed };
        }

        public Chart3DSymbolStyle SymbolStyle { get; }
    }

    /// <summary>One series of points.</summary>
    public class Chart3DPointSeries : IEnumerable
    {
        private readonly List<Chart3DPoint> _points;
        internal Chart3DPointSeries(IEnumerable<Chart3DPoint> pts, Action changed)
        {
            _points = new List<Chart3DPoint>(pts);
            Style = new Chart3DStyle(changed);
        }

        public int Count => _points.Count;
        public Chart3DPoint this[int index] => _points[index];
        public Chart3DStyle Style { get; }
        internal List<Chart3DPoint> Points => _points;
        public IEnumerator GetEnumerator() => _points.GetEnumerator();
    }

    public class Chart3DPointSeriesCollection : IEnumerable
    {
        internal readonly List<Chart3DPointSeries> Items = new List<Chart3DPointSeries>();
        public int Count => Items.Count;
        public Chart3DPointSeries this[int index] => Items[index];
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    /// <summary>The point data of a group: series of (X, Y, Z) points.</summary>
    public class Chart3DDataSetPoint
    {
        internal Action OnChanged;

        public Chart3DPointSeriesCollection SeriesCollection { get; } = new Chart3DPointSeriesCollection();

        /// <summary>Adds a series of points; returns its index.</summary>
        public int AddSeries(Chart3DPoint[] points)
        {
            SeriesCollection.Items.Add(new Chart3DPointSeries(points ?? new Chart3DPoint[0], () => OnChanged?.Invoke()));
            OnChanged?.Invoke();
            return SeriesCollection.Items.Count - 1;
        }

        public void RemoveSeries(int index)
        {
            SeriesCollection.Items.RemoveAt(index);
            OnChanged?.Invoke();
        }

        public double MinX => Extent(p => p.X, true);
        public double MaxX => Extent(p => p.X, false);
        public double MinY => Extent(p => p.Y, true);
        public double MaxY => Extent(p => p.Y, false);
        public double MinZ => Extent(p => p.Z, true);
        public double MaxZ => Extent(p => p.Z, false);

        private double Extent(Func<Chart3DPoint, double> f, bool min)
        {
            double r = min ? double.PositiveInfinity : double.NegativeInfinity;
            foreach (var s in SeriesCollection.Items)
                foreach (var p in s.Points)
                {
                    double v = f(p);
                    if (double.IsNaN(v)) continue;
                    r = min ? Math.Min(r, v) : Math.Max(r, v);
                }
            return double.IsInfinity(r) ? 0 : r;
        }
    }

    /// <summary>The data of a group and the transforms between data and pixels.</summary>
    public class Chart3DData
    {
        private readonly C1Chart3D _chart;
        private Chart3DDataSetPoint _set;

        internal Chart3DData(C1Chart3D chart)
        {
            _chart = chart;
            SetPoint = new Chart3DDataSetPoint();
        }

        public Chart3DDataSetPoint SetPoint
        {
            get { return _set; }
            set
            {
                _set = value ?? new Chart3DDataSetPoint();
                _set.OnChanged = _chart.Changed;
                _chart.Changed();
            }
        }

        /// <summary>The client pixel where a data point is drawn.</summary>
        public bool DataCoordToCoord(double x, double y, double z, ref int pixX, ref int pixY)
        {
            var p = _chart.Project(x, y, z);
            if (double.IsNaN(p.X) || double.IsNaN(p.Y) || double.IsInfinity(p.X) || double.IsInfinity(p.Y)) return false;
            pixX = (int)Math.Round(p.X);
            pixY = (int)Math.Round(p.Y);
            return true;
        }

        /// <summary>The point drawn nearest to a client pixel (false when there is none).</summary>
        public bool CoordToDataIndex(int pixX, int pixY, ref int series, ref int point)
        {
            double best = double.MaxValue;
            int bs = -1, bp = -1;
            for (int s = 0; s < _set.SeriesCollection.Count; s++)
            {
                var ser = _set.SeriesCollection[s];
                for (int i = 0; i < ser.Count; i++)
                {
                    var pt = ser[i];
                    var c = _chart.Project(pt.X, pt.Y, pt.Z);
                    double d = (c.X - pixX) * (c.X - pixX) + (c.Y - pixY) * (c.Y - pixY);
                    if (d < best)
                    {
                        best = d;
                        bs = s;
                        bp = i;
                    }
                }
            }
            if (bs < 0) return false;
            series = bs;
            point = bp;
            return true;
        }
    }

    public class Chart3DElevation
    {
        private readonly C1Chart3D _chart;
        private bool _drop;
        internal Chart3DElevation(C1Chart3D chart) { _chart = chart; }

        /// <summary>Draws a line from each point down to the floor of the box.</summary>
        public bool DropLines { get { return _drop; } set { _drop = value; _chart.Changed(); } }
    }

    public class Chart3DGroup
    {
        internal Chart3DGroup(C1Chart3D chart)
        {
            ChartData = new Chart3DData(chart);
            Elevation = new Chart3DElevation(chart);
        }

        public Chart3DData ChartData { get; }
        public Chart3DElevation Elevation { get; }
    }

    public class Chart3DGroups : IEnumerable
    {
        private readonly Chart3DGroup[] _groups;
        internal Chart3DGroups(C1Chart3D chart) { _groups = new[] { new Chart3DGroup(chart), new Chart3DGroup(chart) }; }
        public Chart3DGroup this[int index] => _groups[index];
        public int Count => _groups.Length;
        public IEnumerator GetEnumerator() => _groups.GetEnumerator();
    }

    /// <summary>Grid lines of an axis on the planes of the box that hold it.</summary>
    public class Chart3DGrid
    {
        private readonly C1Chart3D _chart;
        private bool _xy, _xz, _yz;
        internal Chart3DGrid(C1Chart3D chart) { _chart = chart; }
        public bool IsOnXYPlane { get { return _xy; } set { _xy = value; _chart.Changed(); } }
        public bool IsOnXZPlane { get { return _xz; } set { _xz = value; _chart.Changed(); } }
        public bool IsOnYZPlane { get { return _yz; } set { _yz = value; _chart.Changed(); } }
    }

    /// <summary>An axis: range (automatic from the data until set), annotation format and
    /// title.</summary>
    public class Chart3DAxis
    {
        private readonly C1Chart3D _chart;
        private readonly int _dim;
        private double _min, _max;
        private bool _autoMin = true, _autoMax = true;
        private string _title = "", _annoString = "";
        private FormatEnum _format = FormatEnum.General;

        internal Chart3DAxis(C1Chart3D chart, int dim)
        {
            _chart = chart;
            _dim = dim;
            MajorGrid = new Chart3DGrid(chart);
        }

        public double Min
        {
            get { return _autoMin ? _chart.AutoRange(_dim).Item1 : _min; }
            set { _min = value; _autoMin = false; _chart.Changed(); }
        }

        public double Max
        {
            get { return _autoMax ? _chart.AutoRange(_dim).Item2 : _max; }
            set { _max = value; _autoMax = false; _chart.Changed(); }
        }

        /// <summary>True makes Min follow the data; false keeps the current value.</summary>
        public bool AutoMin
        {
            get { return _autoMin; }
            set { if (!value && _autoMin) _min = _chart.AutoRange(_dim).Item1; _autoMin = value; _chart.Changed(); }
        }

        public bool AutoMax
        {
            get { return _autoMax; }
            set { if (!value && _autoMax) _max = _chart.AutoRange(_dim).Item2; _autoMax = value; _chart.Changed(); }
        }
        /// <summary>
        /// In this stub, AutoMajor and AutoMinor are only stored. Ticks always picks its own step
        /// from the axis range, whereas C1Chart3D uses these flags to choose between automatic and
        /// set tick spacing.
        /// </summary>
        public bool AutoMajor { get; set; } = true;
        public bool AutoMinor { get; set; } = true;

        /// <summary>
        /// Format ignores AnnoFormat and uses AnnoFormatString whenever that string is not empty.
        /// In C1Chart3D, AnnoFormat picks the kind of annotation and decides whether
        /// AnnoFormatString is used at all.
        /// </summary>
        public FormatEnum AnnoFormat { get { return _format; } set { _format = value; _chart.Changed(); } }
        public string AnnoFormatString { get { return _annoString; } set { _annoString = value ?? ""; _chart.Changed(); } }
        public string Title { get { return _title; } set { _title = value ?? ""; _chart.Changed(); } }
        public Chart3DGrid MajorGrid { get; }

        internal string Format(double v)
        {
            try
            {
                if (_annoString.Length > 0) return v.ToString(_annoString, CultureInfo.CurrentCulture);
                return Math.Round(v, 10).ToString("G4", CultureInfo.CurrentCulture);
            }
            catch (FormatException)
            {
                return v.ToString(CultureInfo.CurrentCulture);
            }
        }
    }

    /// <summary>The viewing angles (degrees) of the box.</summary>
    public class Chart3DView
    {
        private readonly C1Chart3D _chart;
        private double _rx, _ry, _rz;
        private View3DEnum _view = View3DEnum.Front;

        internal Chart3DView(C1Chart3D chart) { _chart = chart; }

        public double RotationX { get { return _rx; } set { _rx = value; Rotated(); } }
        public double RotationY { get { return _ry; } set { _ry = value; Rotated(); } }
        public double RotationZ { get { return _rz; } set { _rz = value; Rotated(); } }

        /// <summary>Setting a preset view sets the rotations for it.</summary>
        public View3DEnum View3D
        {
            get { return _view; }
            set
            {
                _view = value;
                _rx = _ry = _rz = 0;
                switch (value)
                {
                    case View3DEnum.Back: _ry = 180; break;
                    case View3DEnum.Left: _ry = 90; break;
                    case View3DEnum.Right: _ry = -90; break;
                    case View3DEnum.Top: _rx = -90; break;
                    case View3DEnum.Bottom: _rx = 90; break;
                }
                Rotated();
            }
        }

        /// <summary>Enlargement of the drawn box (1 = fit).</summary>
        public double Zoom { get; set; } = 1;

        /// <summary>Scale of the box along the view (1 = cube).</summary>
        public double Scale { get; set; } = 1;

        /// <summary>Shift of the drawn box in pixels.</summary>
        public PointF Offset { get; set; }

        public event RotateEventHandler AfterRotate;

        internal void SetByMouse(double rx, double ry)
        {
            _rx = rx;
            _ry = ry;
            Rotated();
        }

        private void Rotated()
        {
            _chart.Changed();
            AfterRotate?.Invoke(_chart, new RotateEventArgs(_rx, _ry, _rz));
        }
    }

    public class Chart3DArea
    {
        internal Chart3DArea(C1Chart3D chart)
        {
            AxisX = new Chart3DAxis(chart, 0);
            AxisY = new Chart3DAxis(chart, 1);
            AxisZ = new Chart3DAxis(chart, 2);
            View = new Chart3DView(chart);
        }

        public Chart3DAxis AxisX { get; }
        public Chart3DAxis AxisY { get; }
        public Chart3DAxis AxisZ { get; }
        public Chart3DView View { get; }
    }

    public class Chart3DAttachMethodData
    {
        internal Action OnChanged;
        private int _s, _p;
        private double _x, _y, _z;
        public int SeriesIndex { get { return _s; } set { _s = value; OnChanged?.Invoke(); } }
        public int PointIndex { get { return _p; } set { _p = value; OnChanged?.Invoke(); } }
        public double X { get { return _x; } set { _x = value; OnChanged?.Invoke(); } }
        public double Y { get { return _y; } set { _y = value; OnChanged?.Invoke(); } }
        public double Z { get { return _z; } set { _z = value; OnChanged?.Invoke(); } }
    }

    /// <summary>A text label drawn next to a point, a data coordinate or a pixel.</summary>
    public class Chart3DLabel
    {
        internal Action OnChanged;
        private string _text = "";
        private bool _visible;
        private int _offset;
        private AttachMethodEnum _attach = AttachMethodEnum.DataIndex;

        internal Chart3DLabel(Action changed)
        {
            OnChanged = changed;
            AttachMethodData = new Chart3DAttachMethodData { OnChanged = changed };
        }

        public string Text { get { return _text; } set { _text = value ?? ""; OnChanged?.Invoke(); } }
        public bool Visible { get { return _visible; } set { _visible = value; OnChanged?.Invoke(); } }
        public int Offset { get { return _offset; } set { _offset = value; OnChanged?.Invoke(); } }
        public AttachMethodEnum AttachMethod { get { return _attach; } set { _attach = value; OnChanged?.Invoke(); } }
        public Chart3DAttachMethodData AttachMethodData { get; }
    }

    public class Chart3DLabelsCollection : IEnumerable
    {
        private readonly C1Chart3D _chart;
        internal readonly List<Chart3DLabel> Items = new List<Chart3DLabel>();
        internal Chart3DLabelsCollection(C1Chart3D chart) { _chart = chart; }

        public int Count => Items.Count;
        public int Capacity { get { return Items.Capacity; } set { if (value >= Items.Count) Items.Capacity = value; } }
        public Chart3DLabel this[int index] => Items[index];

        public Chart3DLabel AddNewLabel()
        {
            var l = new Chart3DLabel(_chart.Changed);
            Items.Add(l);
            _chart.Changed();
            return l;
        }

        public void RemoveAt(int index)
        {
            Items.RemoveAt(index);
            _chart.Changed();
        }

        public void Clear()
        {
            Items.Clear();
            _chart.Changed();
        }

        public IEnumerator GetEnumerator() => Items.ToArray().GetEnumerator();
    }

    public class Chart3DLabels
    {
        internal Chart3DLabels(C1Chart3D chart) { LabelsCollection = new Chart3DLabelsCollection(chart); }
        public Chart3DLabelsCollection LabelsCollection { get; }
    }

    /// <summary>A mouse action: its button and modifier keys, and whether it is on.</summary>
    public class Chart3DAction
    {
        internal Chart3DAction(string name) { Name = name; }
        public string Name { get; }
        public bool Enabled { get; set; } = true;
        public MouseButtons MouseButton { get; set; } = MouseButtons.None;
        public Keys Modifier { get; set; } = Keys.None;
    }

    public class Chart3DActionsCollection : IEnumerable
    {
        internal readonly List<Chart3DAction> Items = new List<Chart3DAction>();

        internal Chart3DActionsCollection()
        {
            foreach (var n in new[] { "Rotate", "Zoom", "Scale", "Translate", "Reset", "SetFreeRotation", "SetRotationAxisX", "SetRotationAxisY", "SetRotationAxisZ" })
                Items.Add(new Chart3DAction(n));
            this["Rotate"].MouseButton = MouseButtons.Left;
            this["Zoom"].MouseButton = MouseButtons.Left;
            this["Zoom"].Modifier = Keys.Shift | Keys.Alt;
            this["Scale"].MouseButton = MouseButtons.Middle;
            this["Translate"].MouseButton = MouseButtons.Right;
        }

        public Chart3DAction this[string name]
        {
            get
            {
                var a = Items.Find(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
                if (a == null) throw new ArgumentException("No action named " + name, nameof(name));
                return a;
            }
        }

        public int Count => Items.Count;
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    public class Chart3DInteraction
    {
        public bool Enabled { get; set; } = true;
        public Chart3DActionsCollection Actions { get; } = new Chart3DActionsCollection();
    }

    public class C1Chart3D : Control, ISupportInitialize
    {
        private int _updateLevel;
        private string _propBag = "";
        private Point _dragStart;
        private Chart3DAction _drag;
        private double _dragRx, _dragRy, _dragZoom, _dragScale;
        private PointF _dragOffset;
        private Rectangle _zoomBand;

        public C1Chart3D()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            BackColor = Color.White;
            ChartGroups = new Chart3DGroups(this);
            ChartArea = new Chart3DArea(this);
            ChartLabels = new Chart3DLabels(this);
            Interaction = new Chart3DInteraction();
        }

        public Chart3DGroups ChartGroups { get; }
        public Chart3DArea ChartArea { get; }
        public Chart3DLabels ChartLabels { get; }
        public Chart3DInteraction Interaction { get; }

        /// <summary>The chart's saved settings; kept as given.</summary>
        [Browsable(false)]
        public string PropBag
        {
            get { return _propBag; }
            set { _propBag = value ?? ""; Changed(); }
        }

        /// <summary>The mouse actions as "Name,Enabled,Button,Modifier[, Modifier];..." (e.g.
        /// "Rotate,True,Left,Shift").</summary>
        public string InteractionData
        {
            get
            {
                var parts = new List<string>();
                foreach (var a in Interaction.Actions.Items)
                    parts.Add(a.Name + "," + a.Enabled + "," + a.MouseButton + "," + a.Modifier);
                return string.Join(";", parts);
            }
            set
            {
                if (string.IsNullOrEmpty(value)) return;
                foreach (var entry in value.Split(';'))
                {
                    var f = entry.Split(',');
                    if (f.Length < 3) continue;
                    var a = Interaction.Actions.Items.Find(x => string.Equals(x.Name, f[0].Trim(), StringComparison.OrdinalIgnoreCase));
                    if (a == null) continue;
                    bool en;
                    if (bool.TryParse(f[1].Trim(), out en)) a.Enabled = en;
                    MouseButtons b;
                    if (Enum.TryParse(f[2].Trim(), true, out b)) a.MouseButton = b;
                    var mods = Keys.None;
                    for (int i = 3; i < f.Length; i++)
                    {
                        Keys k;
                        if (Enum.TryParse(f[i].Trim(), true, out k)) mods |= k;
                    }
                    a.Modifier = mods;
                }
            }
        }

        public void BeginInit() { BeginUpdate(); }
        public void EndInit() { EndUpdate(); }
        public void BeginUpdate() { _updateLevel++; }

        public void EndUpdate()
        {
            if (_updateLevel > 0) _updateLevel--;
            if (_updateLevel == 0) Invalidate();
        }

        internal void Changed()
        {
            if (_updateLevel == 0) Invalidate();
        }

        /// <summary>Copies the chart, drawn at the given size, to the clipboard.</summary>
        public void SaveImage(ImageFormat format, Size size)
        {
            using (var bmp = RenderImage(size)) Clipboard.SetImage(bmp);
        }

        public void SaveImage(string fileName, ImageFormat format, Size size)
        {
            using (var bmp = RenderImage(size)) bmp.Save(fileName, format);
        }

        public void SaveImage(string fileName, ImageFormat format)
        {
            SaveImage(fileName, format, ClientSize);
        }

        private Bitmap RenderImage(Size size)
        {
            var bmp = new Bitmap(Math.Max(1, size.Width), Math.Max(1, size.Height));
            using (var g = Graphics.FromImage(bmp)) Draw(g, new Rectangle(Point.Empty, bmp.Size));
            return bmp;
        }

        // ------------------------------------------------------------------ geometry

        internal Tuple<double, double> AutoRange(int dim)
        {
            var set = ChartGroups[0].ChartData.SetPoint;
            double lo = double.PositiveInfinity, hi = double.NegativeInfinity;
            foreach (var s in set.SeriesCollection.Items)
                foreach (var p in s.Points)
                {
                    double v = dim == 0 ? p.X : dim == 1 ? p.Y : p.Z;
                    if (double.IsNaN(v) || double.IsInfinity(v)) continue;
                    lo = Math.Min(lo, v);
                    hi = Math.Max(hi, v);
                }
            if (lo > hi) return Tuple.Create(0.0, 1.0);
            if (hi == lo) return Tuple.Create(lo - 1, hi + 1);
            return Tuple.Create(lo, hi);
        }

        private Rectangle _drawRect;

        /// <summary>Normalised box coordinates (-1..1) of a data point.</summary>
        private void Normalise(double x, double y, double z, out double nx, out double ny, out double nz)
        {
            nx = Norm(x, ChartArea.AxisX);
            ny = Norm(y, ChartArea.AxisY);
            nz = Norm(z, ChartArea.AxisZ);
        }

        private static double Norm(double v, Chart3DAxis a)
        {
            double min = a.Min, max = a.Max;
            if (max == min) return 0;
            return (v - min) / (max - min) * 2 - 1;
        }

        /// <summary>Rotated box coordinates: (x, y) on screen (y up), z towards the
        /// viewer.</summary>
        private void Rotate(double x, double y, double z, out double rx, out double ry, out double rz)
        {
            var v = ChartArea.View;
            double ay = v.RotationY * Math.PI / 180, ax = v.RotationX * Math.PI / 180, az = v.RotationZ * Math.PI / 180;
            // About Y, then X, then Z.
            double x1 = x * Math.Cos(ay) + z * Math.Sin(ay);
            double z1 = -x * Math.Sin(ay) + z * Math.Cos(ay);
            double y2 = y * Math.Cos(ax) - z1 * Math.Sin(ax);
            double z2 = y * Math.Sin(ax) + z1 * Math.Cos(ax);
            rx = x1 * Math.Cos(az) - y2 * Math.Sin(az);
            ry = x1 * Math.Sin(az) + y2 * Math.Cos(az);
            rz = z2;
        }

        private PointF ToScreen(double nx, double ny, double nz, out double depth)
        {
            double rx, ry, rz;
            Rotate(nx, ny, nz * ChartArea.View.Scale, out rx, out ry, out rz);
            depth = rz;
            var r = _drawRect.IsEmpty ? ClientRectangle : _drawRect;
            double half = Math.Min(r.Width, r.Height) / 2.0 / Math.Sqrt(3) * ChartArea.View.Zoom;
            var o = ChartArea.View.Offset;
            return new PointF((float)(r.X + r.Width / 2.0 + rx * half + o.X), (float)(r.Y + r.Height / 2.0 - ry * half + o.Y));
        }

        internal PointF Project(double x, double y, double z)
        {
            double nx, ny, nz, d;
            Normalise(x, y, z, out nx, out ny, out nz);
            return ToScreen(nx, ny, nz, out d);
        }

        // ------------------------------------------------------------------ painting

        protected override void OnPaint(PaintEventArgs e)
        {
            Draw(e.Graphics, ClientRectangle);
            base.OnPaint(e);
        }

        private void Draw(Graphics g, Rectangle client)
        {
            var saved = _drawRect;
            _drawRect = Rectangle.Inflate(client, -30, -30);
            try
            {
                g.SmoothingMode = SmoothingMode.AntiAlias;
                using (var b = new SolidBrush(BackColor)) g.FillRectangle(b, client);
                DrawGrids(g);
                DrawBox(g);
                DrawAxes(g);
                DrawPoints(g);
                DrawLabels(g);
                if (_zoomBand.Width > 0 && _zoomBand.Height > 0)
                    using (var p = new Pen(Color.Black) { DashStyle = DashStyle.Dash }) g.DrawRectangle(p, _zoomBand);
            }
            finally
            {
                if (client != ClientRectangle) _drawRect = saved;
            }
        }

        private PointF S(double x, double y, double z)
        {
            double d;
            return ToScreen(x, y, z, out d);
        }

        private void DrawBox(Graphics g)
        {
            using (var pen = new Pen(Color.Gray))
            {
                int[] c = { -1, 1 };
                foreach (int a in c)
                    foreach (int b in c)
                    {
                        g.DrawLine(pen, S(-1, a, b), S(1, a, b));
                        g.DrawLine(pen, S(a, -1, b), S(a, 1, b));
                        g.DrawLine(pen, S(a, b, -1), S(a, b, 1));
                    }
            }
        }

        private static IEnumerable<double> Ticks(Chart3DAxis a)
        {
            double min = a.Min, max = a.Max;
            if (!(max > min)) yield break;
            double span = max - min, raw = span / 5, mag = Math.Pow(10, Math.Floor(Math.Log10(raw)));
            double n = raw / mag, step = (n < 1.5 ? 1 : n < 3 ? 2 : n < 7 ? 5 : 10) * mag;
            for (double v = Math.Ceiling(min / step - 1e-9) * step; v <= max + step * 1e-9; v += step)
                yield return Math.Abs(v) < step * 1e-9 ? 0 : v;
        }

        private void DrawGrids(Graphics g)
        {
            using (var pen = new Pen(Color.Gainsboro))
            {
                var ax = ChartArea;
                // A grid of an axis is drawn on the back faces of the planes named.
                foreach (var v in Ticks(ax.AxisX))
                {
                    double n = Norm(v, ax.AxisX);
                    if (ax.AxisX.MajorGrid.IsOnXYPlane) g.DrawLine(pen, S(n, -1, -1), S(n, 1, -1));
                    if (ax.AxisX.MajorGrid.IsOnXZPlane) g.DrawLine(pen, S(n, -1, -1), S(n, -1, 1));
                }
                foreach (var v in Ticks(ax.AxisY))
                {
                    double n = Norm(v, ax.AxisY);
                    if (ax.AxisY.MajorGrid.IsOnXYPlane) g.DrawLine(pen, S(-1, n, -1), S(1, n, -1));
                    if (ax.AxisY.MajorGrid.IsOnYZPlane) g.DrawLine(pen, S(-1, n, -1), S(-1, n, 1));
                }
                foreach (var v in Ticks(ax.AxisZ))
                {
                    double n = Norm(v, ax.AxisZ);
                    if (ax.AxisZ.MajorGrid.IsOnXZPlane) g.DrawLine(pen, S(-1, -1, n), S(1, -1, n));
                    if (ax.AxisZ.MajorGrid.IsOnYZPlane) g.DrawLine(pen, S(-1, -1, n), S(-1, 1, n));
                }
            }
        }

        private void DrawAxes(Graphics g)
        {
            var ax = ChartArea;
            using (var pen = new Pen(Color.Black))
            using (var brush = new SolidBrush(ForeColor))
            {
                DrawAxis(g, pen, brush, ax.AxisX, v => S(Norm(v, ax.AxisX), -1, 1), S(1.25, -1, 1));
                DrawAxis(g, pen, brush, ax.AxisY, v => S(-1, Norm(v, ax.AxisY), 1), S(-1, 1.2, 1));
                DrawAxis(g, pen, brush, ax.AxisZ, v => S(1, -1, Norm(v, ax.AxisZ)), S(1, -1, -1.25));
            }
        }

        private void DrawAxis(Graphics g, Pen pen, Brush brush, Chart3DAxis a, Func<double, PointF> at, PointF titleAt)
        {
            var start = at(a.Min);
            var end = at(a.Max);
            g.DrawLine(pen, start, end);
            foreach (var v in Ticks(a))
            {
                var p = at(v);
                g.FillEllipse(brush, p.X - 1.5f, p.Y - 1.5f, 3, 3);
                var text = a.Format(v);
                if (text.Length > 0) g.DrawString(text, Font, brush, p.X + 3, p.Y + 2);
            }
            if (a.Title.Length > 0)
            {
                var sz = g.MeasureString(a.Title, Font);
                g.DrawString(a.Title, Font, brush, titleAt.X - sz.Width / 2, titleAt.Y - sz.Height / 2);
            }
        }

        private void DrawPoints(Graphics g)
        {
            var grp = ChartGroups[0];
            var set = grp.ChartData.SetPoint;
            var items = new List<Tuple<double, PointF, Chart3DSymbolStyle, PointF>>();
            foreach (var s in set.SeriesCollection.Items)
                foreach (var p in s.Points)
                {
                    double nx, ny, nz, d, d2;
                    Normalise(p.X, p.Y, p.Z, out nx, out ny, out nz);
                    var c = ToScreen(nx, ny, nz, out d);
                    var floor = ToScreen(nx, -1, nz, out d2);
                    items.Add(Tuple.Create(d, c, s.Style.SymbolStyle, floor));
                }
            // Points further away are drawn first.
            items.Sort((a, b) => a.Item1.CompareTo(b.Item1));
            var state = g.Save();
            g.SetClip(ClientRectangle);
            foreach (var it in items)
            {
                if (grp.Elevation.DropLines)
                    using (var pen = new Pen(Color.FromArgb(128, it.Item3.Color))) g.DrawLine(pen, it.Item2, it.Item4);
                DrawSymbol(g, it.Item3, it.Item2);
            }
            g.Restore(state);
        }

        private static void DrawSymbol(Graphics g, Chart3DSymbolStyle st, PointF c)
        {
            float h = Math.Max(1, st.Size) / 2f + 1;
            var r = new RectangleF(c.X - h, c.Y - h, 2 * h, 2 * h);
            switch (st.Shape)
            {
                case SymbolShapeEnum.None:
                    return;
                case SymbolShapeEnum.Sphere:
                    using (var path = new GraphicsPath())
                    {
                        path.AddEllipse(r);
                        using (var b = new PathGradientBrush(path) { CenterColor = ControlPaint.LightLight(st.Color), SurroundColors = new[] { st.Color }, CenterPoint = new PointF(c.X - h / 3, c.Y - h / 3) })
                            g.FillPath(b, path);
                    }
                    return;
                case SymbolShapeEnum.Dot:
                    using (var b = new SolidBrush(st.Color)) g.FillEllipse(b, r);
                    return;
                case SymbolShapeEnum.Tri:
                    using (var b = new SolidBrush(st.Color)) g.FillPolygon(b, new[] { new PointF(c.X, c.Y - h), new PointF(c.X + h, c.Y + h), new PointF(c.X - h, c.Y + h) });
                    return;
                case SymbolShapeEnum.Diamond:
                    using (var b = new SolidBrush(st.Color)) g.FillPolygon(b, new[] { new PointF(c.X, c.Y - h), new PointF(c.X + h, c.Y), new PointF(c.X, c.Y + h), new PointF(c.X - h, c.Y) });
                    return;
                default:
                    using (var b = new SolidBrush(st.Color)) g.FillRectangle(b, r);
                    return;
            }
        }

        private void DrawLabels(Graphics g)
        {
            var set = ChartGroups[0].ChartData.SetPoint;
            using (var brush = new SolidBrush(ForeColor))
                foreach (var lab in ChartLabels.LabelsCollection.Items)
                {
                    if (!lab.Visible || lab.Text.Length == 0) continue;
                    var d = lab.AttachMethodData;
                    PointF at;
                    if (lab.AttachMethod == AttachMethodEnum.Coordinate) at = new PointF((float)d.X, (float)d.Y);
                    else if (lab.AttachMethod == AttachMethodEnum.DataCoordinate) at = Project(d.X, d.Y, d.Z);
                    else
                    {
                        if (d.SeriesIndex < 0 || d.SeriesIndex >= set.SeriesCollection.Count) continue;
                        var ser = set.SeriesCollection[d.SeriesIndex];
                        if (d.PointIndex < 0 || d.PointIndex >= ser.Count) continue;
                        var p = ser[d.PointIndex];
                        at = Project(p.X, p.Y, p.Z);
                    }
                    g.DrawString(lab.Text, Font, brush, at.X + lab.Offset + 3, at.Y - Font.Height - lab.Offset);
                }
        }

        // ------------------------------------------------------------------ interaction

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (CanFocus) Focus();
            base.OnMouseDown(e);
            if (!Interaction.Enabled) return;
            var mods = ModifierKeys;
            foreach (var a in Interaction.Actions.Items)
            {
                if (!a.Enabled || a.MouseButton == MouseButtons.None || a.MouseButton != e.Button || a.Modifier != mods) continue;
                // Only Rotate, Zoom, Scale and Translate ever start a drag. Reset and the
                // SetFreeRotation and SetRotationAxis actions can be configured but do nothing
                // here, whereas in C1Chart3D, Reset restores the initial view.
                if (a.Name != "Rotate" && a.Name != "Zoom" && a.Name != "Scale" && a.Name != "Translate") continue;
                _drag = a;
                _dragStart = e.Location;
                _dragRx = ChartArea.View.RotationX;
                _dragRy = ChartArea.View.RotationY;
                _dragZoom = ChartArea.View.Zoom;
                _dragScale = ChartArea.View.Scale;
                _dragOffset = ChartArea.View.Offset;
                Capture = true;
                return;
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_drag == null) return;
            int dx = e.X - _dragStart.X, dy = e.Y - _dragStart.Y;
            switch (_drag.Name)
            {
                case "Rotate":
                    ChartArea.View.SetByMouse(_dragRx - dy * 0.5, _dragRy - dx * 0.5);
                    break;
                case "Scale":
                    ChartArea.View.Scale = Math.Max(0.05, _dragScale * Math.Exp(-dy / 200.0));
                    Invalidate();
                    break;
                case "Translate":
                    ChartArea.View.Offset = new PointF(_dragOffset.X + dx, _dragOffset.Y + dy);
                    Invalidate();
                    break;
                case "Zoom":
                    _zoomBand = Rectangle.FromLTRB(Math.Min(_dragStart.X, e.X), Math.Min(_dragStart.Y, e.Y), Math.Max(_dragStart.X, e.X), Math.Max(_dragStart.Y, e.Y));
                    Invalidate();
                    break;
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (_drag == null) return;
            if (_drag.Name == "Zoom" && _zoomBand.Width > 3 && _zoomBand.Height > 3)
            {
                // The band's centre moves to the centre and the band grows to fill the view.
                var r = Rectangle.Inflate(ClientRectangle, -30, -30);
                double f = Math.Min((double)r.Width / _zoomBand.Width, (double)r.Height / _zoomBand.Height);
                var bc = new PointF(_zoomBand.X + _zoomBand.Width / 2f, _zoomBand.Y + _zoomBand.Height / 2f);
                var cc = new PointF(r.X + r.Width / 2f, r.Y + r.Height / 2f);
                var o = ChartArea.View.Offset;
                ChartArea.View.Offset = new PointF((float)((o.X + cc.X - bc.X) * f), (float)((o.Y + cc.Y - bc.Y) * f));
                ChartArea.View.Zoom = _dragZoom * f;
            }
            _zoomBand = Rectangle.Empty;
            _drag = null;
            Capture = false;
            Invalidate();
        }
    }
}
