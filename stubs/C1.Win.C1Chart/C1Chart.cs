// Stand-in for ComponentOne C1Chart (outside library, not served by any registry): the 2D chart
// control. It lays out header, footer, legend, chart area and plot area, draws the groups' series
// with GDI+ as their chart type says (XY lines and symbols, steps, areas, clustered bars, Gantt
// bars), axes with annotations, value labels, grid lines, alarm zones, scroll bars and free
// labels, and converts between data and pixels for hit testing. Mouse interaction (zoom,
// translate, scale), tooltips, highlighting and clickable point styles work on the drawn data.
// Written from the program's calls; the PropBag it reads is the XML form the program itself
// holds (groups with series data and styles, header/footer/legend, chart area and axes).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
    public partial class C1Chart : Control, ISupportInitialize
    {
        private int _updateLevel;
        private bool _painting;
        private bool _changedPending;
        private Layout _layout;
        private readonly System.Windows.Forms.ToolTip _tip = new System.Windows.Forms.ToolTip();
        private string _propBag = "";

        public C1Chart()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint |
                     ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            BackColor = SystemColors.Window;
            InitElements();
        }

        private void InitElements()
        {
            Style = new Style { OnChanged = Relayout, BackColor = SystemColors.Control };
            ChartArea = new Area(this);
            ChartGroups = new ChartGroups(this);
            ChartLabels = new ChartLabels(this);
            Header = new Title(this, CompassEnum.North) { Style = { Font = new Font(SystemFonts.DefaultFont.FontFamily, 10f, FontStyle.Bold) } };
            Footer = new Title(this, CompassEnum.South);
            Legend = new Legend(this);
            ToolTip = new ChartToolTip();
            Interaction = new Interaction();
            _layout = null;
        }

        public ChartGroups ChartGroups { get; private set; }
        public Area ChartArea { get; private set; }
        public ChartLabels ChartLabels { get; private set; }
        public Title Header { get; private set; }
        public Title Footer { get; private set; }
        public Legend Legend { get; private set; }
        public new Style Style { get; private set; }
        public new ChartToolTip ToolTip { get; private set; }
        public Interaction Interaction { get; private set; }

        /// <summary>Whether PrintChart shows the print dialog first.</summary>
        public bool PrintDialogUsage { get; set; } = true;

        /// <summary>Raised whenever the data or settings of the chart change.</summary>
        public event EventHandler ChartChanged;

        /// <summary>Raised while the chart is laid out, before labels are drawn, so that handlers
        /// can place labels.</summary>
        public event EventHandler LayoutLabels;

        public event ShowTooltipEventHandler ShowTooltip;
        public event TransformEventHandler Transform;
        public event AxisScrollEventHandler AxisScroll;
        /// <summary>Raised with AxisScroll when the user scrolls an axis: horizontal for the X axis,
        /// vertical for the Y axes, with the scroll bar's new (centre) value.</summary>
        public event ScrollEventHandler Scroll;

        // ---------------------------------------------------------------- update control

        public void BeginUpdate()
        {
            _updateLevel++;
        }

        public void EndUpdate()
        {
            if (_updateLevel > 0) _updateLevel--;
            if (_updateLevel == 0) Relayout();
        }

        public void BeginInit() { BeginUpdate(); }

        public void EndInit() { EndUpdate(); }

        /// <summary>Drops every setting and all data: the chart is as new.</summary>
        public void Reset()
        {
            _propBag = "";
            InitElements();
            Relayout();
        }

        internal void DataChanged()
        {
            Relayout();
        }

        internal void Relayout()
        {
            _changedPending = true;
            // Changes made by handlers while the chart paints keep this frame's layout.
            if (_painting) return;
            _layout = null;
            if (_updateLevel == 0) Invalidate();
        }

        internal new void Invalidate()
        {
            if (_updateLevel == 0 && !_painting) base.Invalidate();
        }

        protected override void OnResize(EventArgs e)
        {
            _layout = null;
            base.OnResize(e);
        }

        protected override void OnFontChanged(EventArgs e)
        {
            _layout = null;
            base.OnFontChanged(e);
        }

        // ---------------------------------------------------------------- PropBag

        /// <summary>The chart's settings and data as XML (groups with their series, titles,
        /// legend, chart area, axes and styles).</summary>
        [Browsable(false)]
        public string PropBag
        {
            // The getter returns the last string assigned, or an empty string after Reset. It does
            // not reflect changes made later through the object model, whereas C1Chart builds the
            // XML from the chart's current settings when PropBag is read.
            get { return _propBag; }
            set
            {
                BeginUpdate();
                try
                {
                    // The settings it holds replace the current ones; the rest stay as set.
                    _propBag = value ?? "";
                    PropBagReader.Apply(this, _propBag);
                }
                finally
                {
                    EndUpdate();
                }
            }
        }

        // ---------------------------------------------------------------- images and printing

        /// <summary>Saves the chart as an image file.</summary>
        public void SaveImage(string fileName, ImageFormat format)
        {
            using (var bmp = new Bitmap(Math.Max(1, Width), Math.Max(1, Height)))
            {
                DrawToBitmap(bmp, new Rectangle(0, 0, bmp.Width, bmp.Height));
                bmp.Save(fileName, format);
            }
        }

        public void SaveImage(string fileName, ImageFormat format, Size size)
        {
            using (var bmp = new Bitmap(Math.Max(1, size.Width), Math.Max(1, size.Height)))
            {
                using (var g = Graphics.FromImage(bmp)) Draw(g, new Rectangle(Point.Empty, size));
                bmp.Save(fileName, format);
            }
        }

        /// <summary>Prints the chart (or a part of it) on one page.</summary>
        public void PrintChart(PrintScaleEnum scale, Rectangle area, PageSettings pageSettings)
        {
            using (var doc = new PrintDocument())
            {
                if (pageSettings != null) doc.DefaultPageSettings = pageSettings;
                if (PrintDialogUsage)
                {
                    using (var dlg = new PrintDialog { Document = doc, UseEXDialog = true })
                        if (dlg.ShowDialog(FindForm()) != DialogResult.OK) return;
                }
                var src = area.Width > 0 && area.Height > 0 ? area : ClientRectangle;
                doc.PrintPage += (s, e) =>
                {
                    using (var bmp = new Bitmap(Math.Max(1, ClientSize.Width), Math.Max(1, ClientSize.Height)))
                    {
                        DrawToBitmap(bmp, new Rectangle(Point.Empty, bmp.Size));
                        var m = e.MarginBounds;
                        RectangleF dest;
                        if (scale == PrintScaleEnum.Stretch)
                            dest = m;
                        else
                        {
                            float f = Math.Min((float)m.Width / src.Width, (float)m.Height / src.Height);
                            dest = new RectangleF(m.X, m.Y, src.Width * f, src.Height * f);
                        }
                        e.Graphics.DrawImage(bmp, dest, src, GraphicsUnit.Pixel);
                    }
                };
                doc.Print();
            }
        }

        public void PrintChart(PrintScaleEnum scale)
        {
            PrintChart(scale, ClientRectangle, null);
        }

        // ---------------------------------------------------------------- regions

        /// <summary>The element of the chart under a client pixel.</summary>
        public ChartRegionEnum ChartRegionFromCoord(int x, int y)
        {
            var l = GetLayout();
            if (!ClientRectangle.Contains(x, y)) return ChartRegionEnum.Outside;
            if (l.Plot.Contains(x, y)) return ChartRegionEnum.PlotArea;
            if (l.Header.Contains(x, y)) return ChartRegionEnum.Header;
            if (l.Footer.Contains(x, y)) return ChartRegionEnum.Footer;
            if (l.Legend.Contains(x, y)) return ChartRegionEnum.Legend;
            foreach (var ax in l.Axes)
                if (ax.Band.Contains(x, y))
                    return ax.Axis.Id == AxisIdEnum.X ? ChartRegionEnum.AxisX : ax.Axis.Id == AxisIdEnum.Y ? ChartRegionEnum.AxisY : ChartRegionEnum.AxisY2;
            if (l.Area.Contains(x, y)) return ChartRegionEnum.ChartArea;
            return ChartRegionEnum.Outside;
        }

        internal Rectangle PlotRectangle => GetLayout().Plot;
        internal Rectangle AreaRectangle => GetLayout().Area;
        internal Rectangle LegendRectangle => GetLayout().Legend;

        internal Rectangle TitleRectangle(Title t)
        {
            var l = GetLayout();
            return ReferenceEquals(t, Header) ? l.Header : l.Footer;
        }

        // ---------------------------------------------------------------- data ranges

        internal bool HasBarLikeGroup
        {
            get
            {
                foreach (ChartGroup g in ChartGroups)
                    if (g.IsBarLike && g.ChartData.SeriesList.Count > 0) return true;
                return false;
            }
        }

        internal bool HasBarLikeGroupOn(AxisIdEnum id)
        {
            var g = id == AxisIdEnum.Y2 ? ChartGroups.Group1 : ChartGroups.Group0;
            return g.ChartType == Chart2DTypeEnum.Bar || g.ChartType == Chart2DTypeEnum.Area;
        }

        /// <summary>Smallest and largest value plotted against an axis (NaN when none).</summary>
        internal Tuple<double, double> DataRange(AxisIdEnum id)
        {
            double lo = double.PositiveInfinity, hi = double.NegativeInfinity;
            foreach (ChartGroup g in ChartGroups)
            {
                if (id == AxisIdEnum.Y && g.Index != 0) continue;
                if (id == AxisIdEnum.Y2 && g.Index != 1) continue;
                var list = g.ChartData.SeriesList;
                for (int s = 0; s < list.Count; s++)
                {
                    var ser = list[s];
                    if (ser.Display == SeriesDisplayEnum.Hide) continue;
                    int n = ser.Length;
                    for (int p = 0; p < n; p++)
                    {
                        if (id == AxisIdEnum.X)
                        {
                            if (g.ChartType != Chart2DTypeEnum.Gantt && g.ChartData.IsHole(ser.Y[p])) continue;
                            double x = g.XValue(s, p);
                            if (double.IsNaN(x)) continue;
                            lo = Math.Min(lo, x);
                            hi = Math.Max(hi, x);
                        }
                        else
                        {
                            Extend(g, ser.Y[p], ref lo, ref hi);
                            if (g.ChartType == Chart2DTypeEnum.Gantt) Extend(g, ser.Y1[p], ref lo, ref hi);
                        }
                    }
                }
            }
            if (lo > hi) return Tuple.Create(double.NaN, double.NaN);
            return Tuple.Create(lo, hi);
        }

        private static void Extend(ChartGroup g, object v, ref double lo, ref double hi)
        {
            if (g.ChartData.IsHole(v)) return;
            double d = ChartData.ToDouble(v);
            if (double.IsInfinity(d) || Math.Abs(d) >= double.MaxValue / 2) return;
            lo = Math.Min(lo, d);
            hi = Math.Max(hi, d);
        }

        // ---------------------------------------------------------------- transforms

        private static double Frac(Axis a, double v)
        {
            // This stub maps values to pixels only linearly, even when an axis is set to
            // logarithmic. C1Chart also maps logarithmic axes.
            double min = a.Min, max = a.Max;
            if (max == min) return 0.5;
            double f = (v - min) / (max - min);
            return a.Reversed ? 1 - f : f;
        }

        private static double Unfrac(Axis a, double f)
        {
            if (a.Reversed) f = 1 - f;
            return a.Min + f * (a.Max - a.Min);
        }

        /// <summary>Client pixel of a data coordinate.</summary>
        internal PointF DataToPixel(double x, double y, Axis yAxis)
        {
            var plot = GetLayout().Plot;
            double fx = Frac(ChartArea.AxisX, x), fy = Frac(yAxis, y);
            if (ChartArea.Inverted)
                return new PointF((float)(plot.Left + fy * plot.Width), (float)(plot.Bottom - fx * plot.Height));
            return new PointF((float)(plot.Left + fx * plot.Width), (float)(plot.Bottom - fy * plot.Height));
        }

        /// <summary>Data coordinate of a client pixel.</summary>
        internal PointF2 PixelToData(double px, double py, Axis yAxis)
        {
            var plot = GetLayout().Plot;
            double fh = plot.Width > 0 ? (px - plot.Left) / plot.Width : 0;
            double fv = plot.Height > 0 ? (plot.Bottom - py) / plot.Height : 0;
            if (ChartArea.Inverted)
                return new PointF2(Unfrac(ChartArea.AxisX, fv), Unfrac(yAxis, fh));
            return new PointF2(Unfrac(ChartArea.AxisX, fh), Unfrac(yAxis, fv));
        }

        internal struct PointF2
        {
            public PointF2(double x, double y) { X = x; Y = y; }
            public double X, Y;
        }

        /// <summary>Rectangle of a bar or Gantt bar in client pixels (empty when the point has
        /// none).</summary>
        internal RectangleF BarRectangle(ChartGroup g, int series, int point)
        {
            var list = g.ChartData.SeriesList;
            if (series < 0 || series >= list.Count) return RectangleF.Empty;
            var ser = list[series];
            if (point < 0 || point >= ser.Length || ser.Display == SeriesDisplayEnum.Hide) return RectangleF.Empty;
            var yAxis = g.YAxis;
            double x = g.XValue(series, point);
            if (double.IsNaN(x)) return RectangleF.Empty;
            double y0, y1, halfWidth;
            if (g.ChartType == Chart2DTypeEnum.Gantt)
            {
                if (g.ChartData.IsHole(ser.Y[point]) || g.ChartData.IsHole(ser.Y1[point])) return RectangleF.Empty;
                y0 = ser.Y.GetDouble(point);
                y1 = ser.Y1.GetDouble(point);
                halfWidth = g.Gantt.Width / 200.0;
            }
            else if (g.ChartType == Chart2DTypeEnum.Bar)
            {
                if (g.ChartData.IsHole(ser.Y[point])) return RectangleF.Empty;
                int shown = 0, slot = 0;
                for (int s = 0; s < list.Count; s++)
                {
                    if (list[s].Display == SeriesDisplayEnum.Hide) continue;
                    if (s == series) slot = shown;
                    shown++;
                }
                // The bars of all shown series are always clustered side by side around the X
                // value, each starting from zero clamped into the axis range. C1Chart stacks them
                // instead when the group is set to stacked.
                double total = g.Bar.Width / 100.0;
                double each = total / Math.Max(1, shown);
                x = x - total / 2 + each * (slot + 0.5);
                halfWidth = each / 2;
                y1 = ser.Y.GetDouble(point);
                y0 = Math.Max(yAxis.Min, Math.Min(yAxis.Max, 0));
            }
            else
            {
                return RectangleF.Empty;
            }
            var a = DataToPixel(x - halfWidth, y0, yAxis);
            var b = DataToPixel(x + halfWidth, y1, yAxis);
            var r = RectangleF.FromLTRB(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Max(a.X, b.X), Math.Max(a.Y, b.Y));
            return r;
        }

        // ---------------------------------------------------------------- layout

        internal sealed class AxisBand
        {
            public Axis Axis;
            public bool Vertical;
            public bool Far; // right of / above the plot
            public Rectangle Band;
            public Rectangle ScrollBar;
        }

        internal sealed class Layout
        {
            public Rectangle Header, Footer, Legend, Area, Plot;
            public List<AxisBand> Axes = new List<AxisBand>();
            public List<KeyValuePair<ChartDataSeries, ChartGroup>> LegendItems = new List<KeyValuePair<ChartDataSeries, ChartGroup>>();
            public int LegendLineHeight;
        }

        internal Layout GetLayout()
        {
            if (_layout == null || _layoutSize != ClientSize)
            {
                using (var bmp = new Bitmap(1, 1))
                using (var g = Graphics.FromImage(bmp)) _layout = ComputeLayout(g, ClientRectangle);
                _layoutSize = ClientSize;
            }
            return _layout;
        }

        private Size _layoutSize;

        private bool AxisShown(Axis a)
        {
            if (a.Id == AxisIdEnum.Y2)
                return a.Visible || ChartGroups.Group1.ChartData.SeriesList.Count > 0;
            return a.Visible;
        }

        private Layout ComputeLayout(Graphics g, Rectangle client)
        {
            var l = new Layout();
            var rest = client;
            if (Header.Shown)
            {
                var sz = MeasureTitle(g, Header, rest.Width);
                l.Header = new Rectangle(rest.X, rest.Y, rest.Width, sz.Height + 4);
                rest = Rectangle.FromLTRB(rest.Left, l.Header.Bottom, rest.Right, rest.Bottom);
            }
            if (Footer.Shown)
            {
                var sz = MeasureTitle(g, Footer, rest.Width);
                l.Footer = new Rectangle(rest.X, rest.Bottom - sz.Height - 4, rest.Width, sz.Height + 4);
                rest = Rectangle.FromLTRB(rest.Left, rest.Top, rest.Right, l.Footer.Top);
            }
            if (Legend.Visible)
            {
                foreach (ChartGroup grp in ChartGroups)
                    foreach (ChartDataSeries s in grp.ChartData.SeriesList)
                        if (s.LegendEntry && s.Display == SeriesDisplayEnum.Show) l.LegendItems.Add(new KeyValuePair<ChartDataSeries, ChartGroup>(s, grp));
                if (l.LegendItems.Count > 0 || Legend.Text.Length > 0)
                {
                    var font = Legend.Style.FontOr(Font);
                    int lineH = (int)Math.Ceiling(font.GetHeight(g)) + 4;
                    int w = 0;
                    foreach (var kv in l.LegendItems) w = Math.Max(w, (int)Math.Ceiling(g.MeasureString(kv.Key.Label, font).Width));
                    if (Legend.Text.Length > 0) w = Math.Max(w - 24, (int)Math.Ceiling(g.MeasureString(Legend.Text, font).Width));
                    w = Math.Min(w + 34, Math.Max(40, rest.Width / 2));
                    int h = lineH * (l.LegendItems.Count + (Legend.Text.Length > 0 ? 1 : 0)) + 6;
                    h = Math.Min(h, rest.Height);
                    l.LegendLineHeight = lineH;
                    switch (Legend.Compass)
                    {
                        case CompassEnum.West:
                            l.Legend = new Rectangle(rest.X + 2, rest.Y + (rest.Height - h) / 2, w, h);
                            rest = Rectangle.FromLTRB(l.Legend.Right + 2, rest.Top, rest.Right, rest.Bottom);
                            break;
                        case CompassEnum.North:
                            l.Legend = new Rectangle(rest.X + (rest.Width - w) / 2, rest.Y + 2, w, h);
                            rest = Rectangle.FromLTRB(rest.Left, l.Legend.Bottom + 2, rest.Right, rest.Bottom);
                            break;
                        case CompassEnum.South:
                            l.Legend = new Rectangle(rest.X + (rest.Width - w) / 2, rest.Bottom - h - 2, w, h);
                            rest = Rectangle.FromLTRB(rest.Left, rest.Top, rest.Right, l.Legend.Top - 2);
                            break;
                        default:
                            l.Legend = new Rectangle(rest.Right - w - 2, rest.Y + (rest.Height - h) / 2, w, h);
                            rest = Rectangle.FromLTRB(rest.Left, rest.Top, l.Legend.Left - 2, rest.Bottom);
                            break;
                    }
                }
            }
            var area = rest;
            if (ChartArea.UserLocation.HasValue) area.Location = ChartArea.UserLocation.Value;
            if (ChartArea.UserSize.HasValue) area.Size = ChartArea.UserSize.Value;
            l.Area = area;

            // Space for each shown axis: annotations, ticks, title and scroll bar.
            var m = ChartArea.Margins;
            int left = m.Left, right = m.Right, top = m.Top, bottom = m.Bottom;
            var bands = new List<AxisBand>();
            foreach (var ax in new[] { ChartArea.AxisX, ChartArea.AxisY, ChartArea.AxisY2 })
            {
                if (!AxisShown(ax)) continue;
                bool vertical = (ax.Id == AxisIdEnum.X) == ChartArea.Inverted;
                bool far;
                if (vertical) far = ax.Compass == CompassEnum.East || (ax.Id == AxisIdEnum.Y2 && ax.Compass != CompassEnum.West);
                else far = ax.Compass == CompassEnum.North || (ax.Id == AxisIdEnum.Y2 && ax.Compass != CompassEnum.South);
                var band = new AxisBand { Axis = ax, Vertical = vertical, Far = far };
                int thick = AxisThickness(g, ax, vertical);
                int sb = ax.ScrollBar.Visible ? ax.ScrollBar.Size : 0;
                if (vertical)
                {
                    if (far) { band.Band = new Rectangle(0, 0, thick + sb, 0); right += thick + sb; }
                    else { band.Band = new Rectangle(0, 0, thick + sb, 0); left += thick + sb; }
                }
                else
                {
                    if (far) { band.Band = new Rectangle(0, 0, 0, thick + sb); top += thick + sb; }
                    else { band.Band = new Rectangle(0, 0, 0, thick + sb); bottom += thick + sb; }
                }
                bands.Add(band);
            }
            // Room for the half of an annotation that sticks out at the ends of an axis.
            int fontH = (int)Math.Ceiling(Font.GetHeight(g));
            top = Math.Max(top, fontH / 2 + 2);
            right = Math.Max(right, fontH);
            var plot = Rectangle.FromLTRB(area.Left + left, area.Top + top, area.Right - right, area.Bottom - bottom);
            if (plot.Width < 1) plot.Width = 1;
            if (plot.Height < 1) plot.Height = 1;
            l.Plot = plot;

            // Bands are stacked outward from the plot on each side.
            int lx = plot.Left, rx = plot.Right, ty = plot.Top, by = plot.Bottom;
            foreach (var b in bands)
            {
                int sb = b.Axis.ScrollBar.Visible ? b.Axis.ScrollBar.Size : 0;
                if (b.Vertical)
                {
                    int w = b.Band.Width;
                    if (b.Far) { b.Band = new Rectangle(rx, plot.Top, w, plot.Height); rx += w; b.ScrollBar = sb > 0 ? new Rectangle(b.Band.Left, plot.Top, sb, plot.Height) : Rectangle.Empty; }
                    else { b.Band = new Rectangle(lx - w, plot.Top, w, plot.Height); lx -= w; b.ScrollBar = sb > 0 ? new Rectangle(b.Band.Right - sb, plot.Top, sb, plot.Height) : Rectangle.Empty; }
                }
                else
                {
                    int h = b.Band.Height;
                    if (b.Far) { b.Band = new Rectangle(plot.Left, ty - h, plot.Width, h); ty -= h; b.ScrollBar = sb > 0 ? new Rectangle(plot.Left, b.Band.Bottom - sb, plot.Width, sb) : Rectangle.Empty; }
                    else { b.Band = new Rectangle(plot.Left, by, plot.Width, h); by += h; b.ScrollBar = sb > 0 ? new Rectangle(plot.Left, b.Band.Top, plot.Width, sb) : Rectangle.Empty; }
                }
                l.Axes.Add(b);
            }
            return l;
        }

        private int AxisThickness(Graphics g, Axis ax, bool vertical)
        {
            var font = ax.Font;
            int labelExtent = 0;
            foreach (var t in Annotations(ax))
            {
                var sz = RotatedSize(g.MeasureString(t.Value, font), ax.AnnotationRotation);
                labelExtent = Math.Max(labelExtent, (int)Math.Ceiling(vertical ? sz.Width : sz.Height));
            }
            int titleH = string.IsNullOrEmpty(ax.Text) ? 0 : (int)Math.Ceiling(font.GetHeight(g)) + 4;
            return labelExtent + 6 + titleH + 2;
        }

        private static SizeF RotatedSize(SizeF s, int degrees)
        {
            if (degrees == 0) return s;
            double a = degrees * Math.PI / 180;
            double c = Math.Abs(Math.Cos(a)), sn = Math.Abs(Math.Sin(a));
            return new SizeF((float)(s.Width * c + s.Height * sn), (float)(s.Width * sn + s.Height * c));
        }

        /// <summary>The annotations of an axis: (value, text) pairs.</summary>
        internal List<KeyValuePair<double, string>> Annotations(Axis ax)
        {
            var list = new List<KeyValuePair<double, string>>();
            double min = ax.Min, max = ax.Max;
            if (double.IsNaN(min) || double.IsNaN(max) || max <= min) return list;
            if (ax.AnnoMethod != AnnotationMethodEnum.Values)
            {
                foreach (ValueLabel v in ax.ValueLabels)
                    if (v.NumericValue >= min - 1e-9 * (max - min) && v.NumericValue <= max + 1e-9 * (max - min))
                        list.Add(new KeyValuePair<double, string>(v.NumericValue, v.Text));
                if (ax.AnnoMethod == AnnotationMethodEnum.ValueLabels) return list;
            }
            double step = ax.UnitMajor;
            if (!(step > 0) || (max - min) / step > 200) step = Axis.NiceStep(max - min, 6);
            double start = Math.Ceiling(min / step - 1e-9) * step;
            for (double v = start; v <= max + step * 1e-9; v += step)
            {
                double r = Math.Abs(v) < step * 1e-9 ? 0 : v;
                list.Add(new KeyValuePair<double, string>(r, ax.Format(r, step)));
            }
            return list;
        }

        // ---------------------------------------------------------------- painting

        protected override void OnPaint(PaintEventArgs e)
        {
            if (_changedPending && _updateLevel == 0)
            {
                _changedPending = false;
                ChartChanged?.Invoke(this, EventArgs.Empty);
            }
            _painting = true;
            try
            {
                _layout = null;
                Draw(e.Graphics, ClientRectangle);
            }
            finally
            {
                _painting = false;
                _layout = null;
            }
            base.OnPaint(e);
        }

        private void Draw(Graphics g, Rectangle client)
        {
            g.SmoothingMode = SmoothingMode.AntiAlias;
            _layout = ComputeLayout(g, client);
            _layoutSize = client.Size;
            var l = _layout;

            using (var b = new SolidBrush(BackColor)) g.FillRectangle(b, client);
            Style.FillBackground(g, client);
            Style.Border.Draw(g, client);

            if (Header.Shown) DrawTitle(g, Header, l.Header);
            if (Footer.Shown) DrawTitle(g, Footer, l.Footer);

            if (!ChartArea.Visible) { DrawLegend(g, l); return; }
            ChartArea.Style.FillBackground(g, l.Area);
            ChartArea.Style.Border.Draw(g, l.Area);

            var plot = l.Plot;
            if (ChartArea.PlotArea.Style.BackColor.A > 0 || ChartArea.PlotArea.Style.GradientStyle != GradientStyleEnum.None)
                ChartArea.PlotArea.Style.FillBackground(g, plot);
            else
                using (var b = new SolidBrush(SystemColors.Window)) g.FillRectangle(b, plot);

            // Alarm zones lie under the grid and the data.
            foreach (AlarmZone z in ChartArea.PlotArea.AlarmZones)
            {
                if (!z.Visible) continue;
                var r = z.PixelBounds(this);
                if (r.Width <= 0 || r.Height <= 0) continue;
                using (var b = new SolidBrush(z.BackColor))
                {
                    if (z.Shape == AlarmZoneShapeEnum.Ellipse) g.FillEllipse(b, r);
                    else g.FillRectangle(b, r);
                }
            }

            foreach (var band in l.Axes) DrawGrid(g, band, plot);

            var state = g.Save();
            g.SetClip(plot);
            for (int gi = 0; gi < ChartGroups.Count; gi++)
            {
                var grp = ChartGroups[gi];
                if (!grp.Visible) continue;
                for (int s = 0; s < grp.ChartData.SeriesList.Count; s++)
                {
                    var ser = grp.ChartData.SeriesList[s];
                    if (ser.Display == SeriesDisplayEnum.Hide) continue;
                    DrawSeries(g, grp, s, ser);
                }
            }
            DrawHighlight(g);
            g.Restore(state);

            // Series post-draw handlers may draw anywhere in the chart.
            for (int gi = 0; gi < ChartGroups.Count; gi++)
            {
                var grp = ChartGroups[gi];
                for (int s = 0; s < grp.ChartData.SeriesList.Count; s++)
                {
                    var ser = grp.ChartData.SeriesList[s];
                    if (ser.Display == SeriesDisplayEnum.Hide) continue;
                    ser.RaisePostDraw(new PostDrawSeriesEventArgs(g, gi, s));
                }
            }

            using (var p = new Pen(SystemColors.ControlDark)) g.DrawRectangle(p, plot.X, plot.Y, plot.Width - 1, plot.Height - 1);
            foreach (var band in l.Axes) DrawAxis(g, band, plot);

            LayoutLabels?.Invoke(this, EventArgs.Empty);
            DrawLabels(g);
            DrawLegend(g, l);

            if (_rubberBand.Width > 0 && _rubberBand.Height > 0)
                using (var p = new Pen(Color.Black) { DashStyle = DashStyle.Dash }) g.DrawRectangle(p, _rubberBand);
        }

        /// <summary>The lines of a title made of runs: each line a list of (run, text)
        /// pieces.</summary>
        private static List<List<KeyValuePair<Title.TextRun, string>>> TitleLines(Title t)
        {
            var lines = new List<List<KeyValuePair<Title.TextRun, string>>> { new List<KeyValuePair<Title.TextRun, string>>() };
            foreach (var run in t.Runs)
            {
                var parts = run.Text.Replace("\r\n", "\n").Split('\n');
                for (int i = 0; i < parts.Length; i++)
                {
                    if (i > 0) lines.Add(new List<KeyValuePair<Title.TextRun, string>>());
                    if (parts[i].Length > 0) lines[lines.Count - 1].Add(new KeyValuePair<Title.TextRun, string>(run, parts[i]));
                }
            }
            return lines;
        }

        private Size MeasureTitle(Graphics g, Title t, int width)
        {
            if (t.Runs.Count == 0) return t.Style.MeasureText(g, t.Text, Font, width);
            float h = 0, w = 0;
            foreach (var line in TitleLines(t))
            {
                float lw = 0, lh = t.Style.FontOr(Font).GetHeight(g);
                foreach (var piece in line)
                {
                    var f = piece.Key.Font ?? t.Style.FontOr(Font);
                    var sz = g.MeasureString(piece.Value, f);
                    lw += sz.Width;
                    lh = Math.Max(lh, sz.Height);
                }
                w = Math.Max(w, lw);
                h += lh;
            }
            return new Size((int)Math.Ceiling(w) + 2, (int)Math.Ceiling(h) + 2);
        }

        private void DrawTitle(Graphics g, Title t, Rectangle r)
        {
            t.Style.FillBackground(g, r);
            t.Style.Border.Draw(g, r);
            if (t.Runs.Count == 0)
            {
                t.Style.DrawText(g, t.Text, r, Font, ForeColor);
                return;
            }
            float y = r.Y + 1;
            foreach (var line in TitleLines(t))
            {
                float lw = 0, lh = t.Style.FontOr(Font).GetHeight(g);
                HorizontalAlignment? align = null;
                foreach (var piece in line)
                {
                    var sz = g.MeasureString(piece.Value, piece.Key.Font ?? t.Style.FontOr(Font));
                    lw += sz.Width;
                    lh = Math.Max(lh, sz.Height);
                    if (align == null) align = piece.Key.Alignment;
                }
                var h = align ?? (t.Style.HorizontalAlignment == AlignHorzEnum.Near ? HorizontalAlignment.Left : t.Style.HorizontalAlignment == AlignHorzEnum.Far ? HorizontalAlignment.Right : HorizontalAlignment.Center);
                float x = h == HorizontalAlignment.Left ? r.X + 2 : h == HorizontalAlignment.Right ? r.Right - lw - 2 : r.X + (r.Width - lw) / 2;
                foreach (var piece in line)
                {
                    var f = piece.Key.Font ?? t.Style.FontOr(Font);
                    var c = piece.Key.Color.IsEmpty ? t.Style.ForeOr(ForeColor) : piece.Key.Color;
                    var sz = g.MeasureString(piece.Value, f);
                    using (var b = new SolidBrush(c)) g.DrawString(piece.Value, f, b, x, y + (lh - sz.Height) / 2);
                    x += sz.Width;
                }
                y += lh;
            }
        }

        private void DrawGrid(Graphics g, AxisBand band, Rectangle plot)
        {
            var ax = band.Axis;
            var yAxis = ax.Id == AxisIdEnum.X ? ChartArea.AxisY : ax;
            System.Action<double, Pen> line = (v, pen) =>
            {
                var p = ax.Id == AxisIdEnum.X ? DataToPixel(v, yAxis.Min, yAxis) : DataToPixel(ChartArea.AxisX.Min, v, ax);
                if (band.Vertical) g.DrawLine(pen, plot.Left, p.Y, plot.Right, p.Y);
                else g.DrawLine(pen, p.X, plot.Top, p.X, plot.Bottom);
            };
            double min = ax.Min, max = ax.Max;
            if (!(max > min)) return;
            if (ax.GridMinor.Visible)
            {
                double step = ax.UnitMinor;
                if (step > 0 && (max - min) / step <= 500)
                    using (var pen = GridPen(ax.GridMinor))
                        for (double v = Math.Ceiling(min / step) * step; v <= max; v += step) line(v, pen);
            }
            if (ax.GridMajor.Visible)
            {
                double step = ax.UnitMajor;
                if (step > 0 && (max - min) / step <= 500)
                    using (var pen = GridPen(ax.GridMajor))
                        for (double v = Math.Ceiling(min / step) * step; v <= max; v += step) line(v, pen);
            }
            using (var pen = GridPen(ax.GridMajor))
                foreach (ValueLabel v in ax.ValueLabels)
                    if (v.GridLine && v.NumericValue >= min && v.NumericValue <= max) line(v.NumericValue, pen);
        }

        private static Pen GridPen(ChartGridStyle s)
        {
            var p = new Pen(s.Color, Math.Max(1, s.Thickness));
            if (s.Pattern == LinePatternEnum.Dash) p.DashStyle = DashStyle.Dash;
            else if (s.Pattern == LinePatternEnum.Dot) p.DashStyle = DashStyle.Dot;
            return p;
        }

        private void DrawAxis(Graphics g, AxisBand band, Rectangle plot)
        {
            var ax = band.Axis;
            var font = ax.Font;
            var fore = ax.ForeColor;
            var yAxis = ax.Id == AxisIdEnum.X ? ChartArea.AxisY : ax;
            foreach (ValueLabel v in ax.ValueLabels) v.Rectangle = Rectangle.Empty;
            using (var pen = new Pen(fore))
            using (var brush = new SolidBrush(fore))
            {
                int edge;
                if (band.Vertical)
                {
                    edge = band.Far ? plot.Right : plot.Left;
                    g.DrawLine(pen, edge, plot.Top, edge, plot.Bottom);
                }
                else
                {
                    edge = band.Far ? plot.Top : plot.Bottom;
                    g.DrawLine(pen, plot.Left, edge, plot.Right, edge);
                }
                int sbOffset = band.ScrollBar.IsEmpty ? 0 : (band.Vertical ? band.ScrollBar.Width : band.ScrollBar.Height);
                int dir = band.Far ? -1 : 1;
                var drawn = new List<RectangleF>();
                foreach (var a in Annotations(ax))
                {
                    var p = ax.Id == AxisIdEnum.X ? DataToPixel(a.Key, yAxis.Min, yAxis) : DataToPixel(ChartArea.AxisX.Min, a.Key, ax);
                    var sz = g.MeasureString(a.Value, font);
                    var rsz = RotatedSize(sz, ax.AnnotationRotation);
                    RectangleF r;
                    if (band.Vertical)
                    {
                        if (ax.TickMajor != TickMarksEnum.None) g.DrawLine(pen, edge, p.Y, edge - dir * 4, p.Y);
                        float x = band.Far ? edge + 5 + sbOffset : edge - 5 - sbOffset - rsz.Width;
                        r = new RectangleF(x, p.Y - rsz.Height / 2, rsz.Width, rsz.Height);
                    }
                    else
                    {
                        if (ax.TickMajor != TickMarksEnum.None) g.DrawLine(pen, p.X, edge, p.X, edge + dir * 4);
                        float y = band.Far ? edge - 5 - sbOffset - rsz.Height : edge + 5 + sbOffset;
                        r = new RectangleF(p.X - rsz.Width / 2, y, rsz.Width, rsz.Height);
                    }
                    // Overlapping annotations are skipped when the axis asks for it.
                    if (a.Value.Trim().Length > 0)
                    {
                        if (ax.NoAnnoOverlap && drawn.Exists(d => d.IntersectsWith(r))) continue;
                        drawn.Add(r);
                    }
                    DrawRotated(g, a.Value, font, brush, r, sz, ax.AnnotationRotation);
                    foreach (ValueLabel v in ax.ValueLabels)
                        if (v.NumericValue == a.Key && v.Text == a.Value) v.Rectangle = Rectangle.Round(r);
                }
                if (!string.IsNullOrEmpty(ax.Text))
                {
                    int th = (int)Math.Ceiling(font.GetHeight(g)) + 2;
                    using (var sf = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
                    {
                        if (band.Vertical)
                        {
                            float cx = band.Far ? band.Band.Right - th / 2f : band.Band.Left + th / 2f;
                            var st = g.Save();
                            g.TranslateTransform(cx, plot.Top + plot.Height / 2f);
                            g.RotateTransform(band.Far ? 90 : 270);
                            g.DrawString(ax.Text, font, brush, new RectangleF(-plot.Height / 2f, -th / 2f, plot.Height, th), sf);
                            g.Restore(st);
                        }
                        else
                        {
                            float cy = band.Far ? band.Band.Top : band.Band.Bottom - th;
                            g.DrawString(ax.Text, font, brush, new RectangleF(plot.Left, cy, plot.Width, th), sf);
                        }
                    }
                }
            }
            if (!band.ScrollBar.IsEmpty) DrawScrollBar(g, band);
        }

        private static void DrawRotated(Graphics g, string text, Font font, Brush brush, RectangleF box, SizeF textSize, int degrees)
        {
            if (degrees == 0)
            {
                g.DrawString(text, font, brush, box.Location);
                return;
            }
            var st = g.Save();
            g.TranslateTransform(box.X + box.Width / 2, box.Y + box.Height / 2);
            g.RotateTransform(-degrees);
            g.DrawString(text, font, brush, -textSize.Width / 2, -textSize.Height / 2);
            g.Restore(st);
        }

        private void DrawScrollBar(Graphics g, AxisBand band)
        {
            var r = band.ScrollBar;
            g.FillRectangle(SystemBrushes.ControlLight, r);
            var thumb = ThumbRectangle(band);
            g.FillRectangle(SystemBrushes.ControlDark, thumb);
            g.DrawRectangle(SystemPens.ControlDarkDark, r.X, r.Y, r.Width - 1, r.Height - 1);
        }

        /// <summary>The thumb of an axis scroll bar: the visible window within the scroll
        /// range.</summary>
        private RectangleF ThumbRectangle(AxisBand band)
        {
            var sb = band.Axis.ScrollBar;
            var r = band.ScrollBar;
            double lo = sb.Min, hi = sb.Max;
            if (!(hi > lo)) return r;
            double f0 = (band.Axis.Min - lo) / (hi - lo), f1 = (band.Axis.Max - lo) / (hi - lo);
            f0 = Math.Max(0, Math.Min(1, f0));
            f1 = Math.Max(0, Math.Min(1, f1));
            bool rev = band.Axis.Reversed;
            if (band.Vertical)
            {
                // Values grow upwards unless the axis is reversed.
                double a = rev ? f0 : 1 - f1, b = rev ? f1 : 1 - f0;
                return new RectangleF(r.X + 2, (float)(r.Y + a * r.Height), r.Width - 4, (float)Math.Max(6, (b - a) * r.Height));
            }
            else
            {
                double a = rev ? 1 - f1 : f0, b = rev ? 1 - f0 : f1;
                return new RectangleF((float)(r.X + a * r.Width), r.Y + 2, (float)Math.Max(6, (b - a) * r.Width), r.Height - 4);
            }
        }

        private struct PlotPoint
        {
            public PointF P;
            public int Index;
        }

        private void DrawSeries(Graphics g, ChartGroup grp, int s, ChartDataSeries ser)
        {
            var styles = grp.ChartData.PointStylesList.Items;
            var yAxis = grp.YAxis;
            int n = ser.Length;
            switch (grp.ChartType)
            {
                case Chart2DTypeEnum.Bar:
                case Chart2DTypeEnum.Gantt:
                {
                    var baseFill = SeriesFill(ser);
                    for (int p = 0; p < n; p++)
                    {
                        var r = BarRectangle(grp, s, p);
                        if (r.Width <= 0 || r.Height <= 0) continue;
                        var fill = baseFill;
                        var line = ser.LineStyle;
                        foreach (var ps in styles)
                            if (ps.AppliesTo(s, p))
                            {
                                bool replace = (ps.Selection & PointStyleSelectionEnum.ReplaceStyle) != 0;
                                fill = replace ? ps.FillStyle : ps.FillStyle.Over(fill);
                                line = replace ? ps.LineStyle : ps.LineStyle.Over(line);
                            }
                        using (var b = fill.CreateBrush(r)) g.FillRectangle(b, r);
                        using (var pen = new Pen(ControlPaint.Dark(fill.Color1.A == 0 ? Color.Gray : Color.FromArgb(255, fill.Color1))))
                            g.DrawRectangle(pen, r.X, r.Y, r.Width, r.Height);
                    }
                    break;
                }
                // Every chart type other than Bar, Gantt and Area is drawn here as lines and
                // symbols, with Step adding only the stair shape. C1Chart draws its other types,
                // such as pie, polar, radar and bubble charts, in their own forms.
                default:
                {
                    var pts = new List<PlotPoint>(n);
                    for (int p = 0; p < n; p++)
                    {
                        if (grp.ChartData.IsHole(ser.Y[p])) { pts.Add(new PlotPoint { Index = -1 }); continue; }
                        double x = grp.XValue(s, p);
                        if (double.IsNaN(x) || grp.ChartData.IsHole(ser.X.Count > p ? ser.X[p] : (object)p)) { pts.Add(new PlotPoint { Index = -1 }); continue; }
                        var c = DataToPixel(x, ser.Y.GetDouble(p), yAxis);
                        if (float.IsNaN(c.X) || float.IsNaN(c.Y) || float.IsInfinity(c.X) || float.IsInfinity(c.Y)) { pts.Add(new PlotPoint { Index = -1 }); continue; }
                        c = new PointF(Math.Max(-1e6f, Math.Min(1e6f, c.X)), Math.Max(-1e6f, Math.Min(1e6f, c.Y)));
                        pts.Add(new PlotPoint { P = c, Index = p });
                    }
                    if (grp.ChartType == Chart2DTypeEnum.Area) DrawAreaFill(g, grp, ser, pts, yAxis);
                    if (ser.LineStyle.Pattern != LinePatternEnum.None)
                        using (var pen = ser.LineStyle.CreatePen())
                        {
                            var run = new List<PointF>();
                            foreach (var pp in pts)
                            {
                                if (pp.Index < 0) { DrawRun(g, pen, run, grp.ChartType == Chart2DTypeEnum.Step); run.Clear(); continue; }
                                run.Add(pp.P);
                            }
                            DrawRun(g, pen, run, grp.ChartType == Chart2DTypeEnum.Step);
                        }
                    foreach (var pp in pts)
                    {
                        if (pp.Index < 0) continue;
                        var sym = ser.SymbolStyle;
                        foreach (var ps in styles)
                            if (ps.AppliesTo(s, pp.Index))
                                sym = (ps.Selection & PointStyleSelectionEnum.ReplaceStyle) != 0 ? ps.SymbolStyle : ps.SymbolStyle.Over(sym);
                        sym.Draw(g, pp.P);
                    }
                    break;
                }
            }
        }

        private static FillStyle SeriesFill(ChartDataSeries ser)
        {
            // A series whose fill was never set is filled in its line colour when that was set.
            if (!ser.FillStyle.AnySet && ser.LineStyle.ColorSet)
                return new FillStyle { Color1 = ser.LineStyle.Color };
            return ser.FillStyle;
        }

        private static void DrawRun(Graphics g, Pen pen, List<PointF> run, bool step)
        {
            if (run.Count < 2) return;
            if (!step)
            {
                g.DrawLines(pen, run.ToArray());
                return;
            }
            var st = new List<PointF>(run.Count * 2);
            for (int i = 0; i < run.Count; i++)
            {
                if (i > 0) st.Add(new PointF(run[i].X, run[i - 1].Y));
                st.Add(run[i]);
            }
            g.DrawLines(pen, st.ToArray());
        }

        private void DrawAreaFill(Graphics g, ChartGroup grp, ChartDataSeries ser, List<PlotPoint> pts, Axis yAxis)
        {
            double baseY = Math.Max(yAxis.Min, Math.Min(yAxis.Max, 0));
            var fill = SeriesFill(ser);
            var run = new List<PointF>();
            System.Action flush = () =>
            {
                if (run.Count < 2) { run.Clear(); return; }
                var poly = new List<PointF>(run);
                var first = DataToPixel(PixelToData(run[0].X, run[0].Y, yAxis).X, baseY, yAxis);
                var last = DataToPixel(PixelToData(run[run.Count - 1].X, run[run.Count - 1].Y, yAxis).X, baseY, yAxis);
                poly.Add(last);
                poly.Add(first);
                var bounds = RectangleF.FromLTRB(float.MaxValue, float.MaxValue, float.MinValue, float.MinValue);
                float l = float.MaxValue, t = float.MaxValue, r = float.MinValue, b = float.MinValue;
                foreach (var p in poly) { l = Math.Min(l, p.X); t = Math.Min(t, p.Y); r = Math.Max(r, p.X); b = Math.Max(b, p.Y); }
                using (var br = fill.CreateBrush(RectangleF.FromLTRB(l, t, Math.Max(r, l + 1), Math.Max(b, t + 1)))) g.FillPolygon(br, poly.ToArray());
                run.Clear();
            };
            foreach (var pp in pts)
            {
                if (pp.Index < 0) { flush(); continue; }
                run.Add(pp.P);
            }
            flush();
        }

        private void DrawLabels(Graphics g)
        {
            foreach (Label lab in ChartLabels.LabelsCollection)
            {
                if (!lab.Visible || string.IsNullOrEmpty(lab.Text)) continue;
                var r = LabelRectangle(g, lab);
                if (r.IsEmpty) continue;
                var rr = Rectangle.Round(r);
                lab.Style.FillBackground(g, rr);
                lab.Style.Border.Draw(g, rr);
                lab.Style.DrawText(g, lab.Text, rr, Font, ForeColor);
            }
        }

        /// <summary>Where a label is drawn: next to its attach point, on the side its compass
        /// names.</summary>
        internal RectangleF LabelRectangle(Graphics g, Label lab)
        {
            var d = lab.AttachMethodData;
            PointF at;
            switch (lab.AttachMethod)
            {
                case AttachMethodEnum.Coordinate:
                    at = new PointF((float)d.X, (float)d.Y);
                    break;
                case AttachMethodEnum.DataCoordinate:
                {
                    var grp = ChartGroups[Math.Max(0, Math.Min(1, d.GroupIndex))];
                    at = DataToPixel(d.X, d.Y, grp.YAxis);
                    break;
                }
                default:
                {
                    if (d.GroupIndex < 0 || d.GroupIndex > 1) return RectangleF.Empty;
                    var grp = ChartGroups[d.GroupIndex];
                    if (d.SeriesIndex < 0 || d.SeriesIndex >= grp.ChartData.SeriesList.Count) return RectangleF.Empty;
                    if (grp.IsBarLike)
                    {
                        // A bar's point is the end of its value, on the bar's centre line; a
                        // Gantt bar's point is its start.
                        var ser = grp.ChartData.SeriesList[d.SeriesIndex];
                        var br = BarRectangle(grp, d.SeriesIndex, d.PointIndex);
                        if (br.IsEmpty) return RectangleF.Empty;
                        var v = DataToPixel(grp.XValue(d.SeriesIndex, d.PointIndex), ser.Y.GetDouble(d.PointIndex), grp.YAxis);
                        at = ChartArea.Inverted ? new PointF(v.X, br.Top + br.Height / 2) : new PointF(br.Left + br.Width / 2, v.Y);
                    }
                    else
                    {
                        int x = 0, y = 0;
                        if (!grp.DataIndexToCoord(d.SeriesIndex, d.PointIndex, ref x, ref y)) return RectangleF.Empty;
                        at = new PointF(x, y);
                    }
                    break;
                }
            }
            var size = lab.SizeSet ? lab.Size : lab.Style.MeasureText(g, lab.Text, Font, 0);
            float w = size.Width, h = size.Height, off = lab.Offset;
            switch (lab.Compass)
            {
                case LabelCompassEnum.West: return new RectangleF(at.X - off - w, at.Y - h / 2, w, h);
                case LabelCompassEnum.North: return new RectangleF(at.X - w / 2, at.Y - off - h, w, h);
                case LabelCompassEnum.South: return new RectangleF(at.X - w / 2, at.Y + off, w, h);
                case LabelCompassEnum.NorthEast: return new RectangleF(at.X + off, at.Y - off - h, w, h);
                case LabelCompassEnum.NorthWest: return new RectangleF(at.X - off - w, at.Y - off - h, w, h);
                case LabelCompassEnum.SouthEast: return new RectangleF(at.X + off, at.Y + off, w, h);
                case LabelCompassEnum.SouthWest: return new RectangleF(at.X - off - w, at.Y + off, w, h);
                case LabelCompassEnum.Auto: return new RectangleF(at.X - w / 2, at.Y - h / 2, w, h);
                default: return new RectangleF(at.X + off, at.Y - h / 2, w, h);
            }
        }

        private void DrawLegend(Graphics g, Layout l)
        {
            if (l.Legend.Width <= 0 || l.Legend.Height <= 0) return;
            var r = l.Legend;
            Legend.Style.FillBackground(g, r);
            Legend.Style.Border.Draw(g, r);
            var font = Legend.Style.FontOr(Font);
            int y = r.Y + 3;
            using (var brush = new SolidBrush(Legend.Style.ForeOr(ForeColor)))
            {
                if (Legend.Text.Length > 0)
                {
                    g.DrawString(Legend.Text, font, brush, r.X + 3, y);
                    y += l.LegendLineHeight;
                }
                foreach (var kv in l.LegendItems)
                {
                    if (y + l.LegendLineHeight > r.Bottom + 2) break;
                    var ser = kv.Key;
                    var mid = new PointF(r.X + 14, y + l.LegendLineHeight / 2f - 1);
                    if (kv.Value.IsBarLike || kv.Value.ChartType == Chart2DTypeEnum.Area)
                    {
                        var box = new RectangleF(r.X + 6, mid.Y - 5, 16, 10);
                        using (var b = SeriesFill(ser).CreateBrush(box)) g.FillRectangle(b, box);
                        g.DrawRectangle(Pens.Gray, box.X, box.Y, box.Width, box.Height);
                    }
                    else
                    {
                        if (ser.LineStyle.Pattern != LinePatternEnum.None)
                            using (var pen = ser.LineStyle.CreatePen()) g.DrawLine(pen, r.X + 4, mid.Y, r.X + 24, mid.Y);
                        ser.SymbolStyle.Draw(g, mid);
                    }
                    g.DrawString(ser.Label, font, brush, new RectangleF(r.X + 28, y, r.Width - 30, l.LegendLineHeight), new StringFormat(StringFormatFlags.NoWrap) { Trimming = StringTrimming.EllipsisCharacter });
                    y += l.LegendLineHeight;
                }
            }
        }

        private void DrawHighlight(Graphics g)
        {
            if (_hoverGroup < 0) return;
            var grp = ChartGroups[_hoverGroup];
            var hl = grp.ChartData.HighLight;
            if (!hl.Enabled || _hoverSeries < 0 || _hoverSeries >= grp.ChartData.SeriesList.Count) return;
            var ser = grp.ChartData.SeriesList[_hoverSeries];
            if (grp.IsBarLike)
            {
                var r = BarRectangle(grp, _hoverSeries, _hoverPoint);
                if (r.IsEmpty) return;
                var fill = hl.FillStyle.Over(SeriesFill(ser));
                using (var b = fill.CreateBrush(r)) g.FillRectangle(b, r);
                g.DrawRectangle(Pens.Black, r.X, r.Y, r.Width, r.Height);
            }
            else
            {
                int x = 0, y = 0;
                if (!grp.DataIndexToCoord(_hoverSeries, _hoverPoint, ref x, ref y)) return;
                var sym = hl.SymbolStyle.Over(ser.SymbolStyle);
                if (sym.Shape == SymbolShapeEnum.None) sym = new SymbolStyle { Shape = SymbolShapeEnum.Circle, Color = sym.Color };
                sym.Size = sym.Size + 4;
                sym.Draw(g, new PointF(x, y));
            }
        }
    }
}
