// Stand-in for the ChartFX.WinForms chart library (outside library, not served by any registry):
// the chart control. It lays out titles, legend, panes and axes and draws the data with GDI+ as
// the gallery says (lines, curves, steps, scatter, areas, clustered bars), with axis sections,
// custom grid lines, conditional colours, point labels and highlighted points; it hit-tests
// points for tooltips and clicks, lets the user switch the gallery from its context menu, and
// exports itself as an image. Written from the program's calls.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace ChartFX.WinForms
{
    public delegate void PointLabelEventHandler(object sender, PointLabelEventArgs e);
    public delegate void GetTipEventHandler(object sender, GetTipEventArgs e);
    public delegate void HitTestEventHandler(object sender, HitTestEventArgs e);
    public delegate void ChangedByUserEventHandler(object sender, ChangedByUserEventArgs e);

    /// <summary>Asks for the label text of a point; Text starts as the formatted value.</summary>
    public class PointLabelEventArgs : EventArgs
    {
        public PointLabelEventArgs(int series, int point, string text)
        {
            Series = series;
            Point = point;
            Text = text;
        }

        public int Series { get; }
        public int Point { get; }
        public string Text { get; set; }
    }

    /// <summary>What lies under the mouse.</summary>
    public class HitTestEventArgs : MouseEventArgs
    {
        public HitTestEventArgs(MouseEventArgs m, HitType hitType, int series, int point)
            : base(m.Button, m.Clicks, m.X, m.Y, m.Delta)
        {
            HitType = hitType;
            Series = series;
            Point = point;
        }

        public HitType HitType { get; }
        public int Series { get; }
        public int Point { get; }
    }

    /// <summary>Asks for a tooltip text; Text starts with the default tip.</summary>
    public class GetTipEventArgs : EventArgs
    {
        public GetTipEventArgs(HitType hitType, int series, int point, string text)
        {
            HitType = hitType;
            Series = series;
            Point = point;
            Text = text;
        }

        public HitType HitType { get; }
        public int Series { get; }
        public int Point { get; }
        public string Text { get; set; }
    }

    /// <summary>Raised after the user changed the chart (e.g. its gallery).</summary>
    public class ChangedByUserEventArgs : EventArgs
    {
        public ChangedByUserEventArgs(CommandId command) { Command = command; }
        public CommandId Command { get; }
    }

    public partial class Chart : Control, ISupportInitialize
    {
        private static readonly Color[] Palette =
        {
            Color.FromArgb(0, 102, 204), Color.FromArgb(204, 51, 0), Color.FromArgb(0, 153, 51), Color.FromArgb(255, 153, 0),
            Color.FromArgb(102, 51, 153), Color.FromArgb(0, 153, 153), Color.FromArgb(153, 102, 51), Color.FromArgb(204, 0, 153)
        };

        private readonly System.Windows.Forms.ToolTip _tip = new System.Windows.Forms.ToolTip();
        private int _tipSeries = -2, _tipPoint = -2;
        private bool _draggingScroll;
        private int _dragStartX;
        private double _dragViewMin;

        public Chart()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
            BackColor = Color.White;
            Data = new Data(this);
            Series = new SeriesAttributesCollection(this);
            AllSeries = new AllSeriesAttributes(this);
            AxisX = new AxisX(this);
            Panes = new PaneCollection(this);
            Panes.Add(new Pane());
            Titles = new TitleDockableCollection(this);
            LegendBox = new LegendBox(this);
            RandomData = new RandomData(this);
            ConditionalAttributes = new ConditionalAttributesCollection(this);
            Points = new PointAttributesCollection(this);
            Highlight = new HighlightAttributes(this);
            Commands = new CommandCollection();
            var menu = new ContextMenuStrip();
            foreach (Gallery g in new[] { Gallery.Lines, Gallery.Area, Gallery.Bar, Gallery.Scatter, Gallery.Curve, Gallery.Step })
            {
                var gal = g;
                menu.Items.Add(g.ToString(), null, (s, e) => ChangeGalleryByUser(gal));
            }
            _galleryMenu = menu;
        }

        private readonly ContextMenuStrip _galleryMenu;

        public Data Data { get; }
        public SeriesAttributesCollection Series { get; }
        public AllSeriesAttributes AllSeries { get; }
        public AxisX AxisX { get; }
        public AxisY AxisY => MainPane.AxisY;
        public PaneCollection Panes { get; }
        public Pane MainPane => Panes[0];
        public TitleDockableCollection Titles { get; }
        public LegendBox LegendBox { get; }
        public RandomData RandomData { get; }
        public ConditionalAttributesCollection ConditionalAttributes { get; }
        public PointAttributesCollection Points { get; }
        public HighlightAttributes Highlight { get; }
        public CommandCollection Commands { get; }
        public Adornments.BackgroundBase Background { get; set; }

        public Gallery Gallery
        {
            get { return AllSeries.Gallery; }
            set { AllSeries.Gallery = value; }
        }

        public event PointLabelEventHandler GetPointLabel;
        public event GetTipEventHandler GetTip;
        public new event HitTestEventHandler MouseClick;
        public event ChangedByUserEventHandler ChangedByUser;

        public void BeginInit() { }
        public void EndInit() { Invalidate(); }

        internal void DataResized()
        {
            Series.EnsureCount(Data.Series);
            Invalidate();
        }

        internal Color DefaultColor(SeriesAttributes s)
        {
            int i = Series.IndexOf(s);
            return Palette[(i < 0 ? 0 : i) % Palette.Length];
        }

        private void ChangeGalleryByUser(Gallery g)
        {
            if (!Commands[CommandId.Gallery].Enabled) return;
            Gallery = g;
            ChangedByUser?.Invoke(this, new ChangedByUserEventArgs(CommandId.Gallery));
        }

        /// <summary>Copies the chart to the clipboard as an image.</summary>
        public void Export(FileFormat format)
        {
            using (var bmp = Render())
                Clipboard.SetImage(bmp);
        }

        /// <summary>Saves the chart as an image file.</summary>
        public void Export(FileFormat format, string fileName)
        {
            using (var bmp = Render())
            {
                // Every format other than Jpeg, Bitmap and Metafile is written as a PNG image in
                // this stub, whereas ChartFX writes the file in the format asked for.
                ImageFormat f = format == FileFormat.Jpeg ? ImageFormat.Jpeg : format == FileFormat.Bitmap ? ImageFormat.Bmp : format == FileFormat.Metafile ? ImageFormat.Emf : ImageFormat.Png;
                if (f == ImageFormat.Emf)
                {
                    // A metafile is recorded with the same drawing the screen gets.
                    using (var g0 = CreateGraphics())
                    {
                        IntPtr hdc = g0.GetHdc();
                        try
                        {
                            using (var mf = new Metafile(fileName, hdc, new Rectangle(0, 0, Math.Max(1, Width), Math.Max(1, Height)), MetafileFrameUnit.Pixel))
                            using (var g = Graphics.FromImage(mf))
                                Draw(g, new Rectangle(0, 0, Math.Max(1, Width), Math.Max(1, Height)));
                        }
                        finally
                        {
                            g0.ReleaseHdc(hdc);
                        }
                    }
                    return;
                }
                bmp.Save(fileName, f);
            }
        }

        private Bitmap Render()
        {
            var bmp = new Bitmap(Math.Max(1, Width), Math.Max(1, Height));
            using (var g = Graphics.FromImage(bmp)) Draw(g, new Rectangle(0, 0, bmp.Width, bmp.Height));
            return bmp;
        }

        // ------------------------------------------------------------------ data helpers

        internal Pane PaneOf(int series)
        {
            var p = Series[series].Pane;
            return p != null && Panes.Items.Contains(p) ? p : MainPane;
        }

        internal Gallery GalleryOf(int series) => Series[series].Gallery;

        internal double XOf(int series, int point, bool hasX)
        {
            return hasX ? Data.XValues[series, point] : point;
        }

        /// <summary>The data range an axis shows when its Min/Max are not set.</summary>
        internal Tuple<double, double> AutoRange(Axis axis)
        {
            double lo = double.PositiveInfinity, hi = double.NegativeInfinity;
            bool anyBar = false, anyArea = false;
            for (int s = 0; s < Data.Series; s++)
            {
                if (!Series[s].Visible) continue;
                var pane = PaneOf(s);
                if (axis is AxisY && !ReferenceEquals(pane.AxisY, axis)) continue;
                var gal = GalleryOf(s);
                anyBar |= gal == Gallery.Bar;
                anyArea |= gal == Gallery.Area;
                bool hasX = Data.HasX(s);
                for (int p = 0; p < Data.Points; p++)
                {
                    double y = Data.YValues[s, p];
                    if (double.IsNaN(y)) continue;
                    double v = axis is AxisX ? XOf(s, p, hasX) : y;
                    if (double.IsNaN(v) || double.IsInfinity(v)) continue;
                    lo = Math.Min(lo, v);
                    hi = Math.Max(hi, v);
                }
            }
            if (lo > hi) return Tuple.Create(0.0, axis is AxisX ? Math.Max(1, Data.Points - 1) : 1.0);
            if (axis is AxisX)
            {
                if (anyBar) return Tuple.Create(lo - 0.5, hi + 0.5);
                if (hi == lo) return Tuple.Create(lo - 1, hi + 1);
                return Tuple.Create(lo, hi);
            }
            if (anyBar || anyArea) { lo = Math.Min(lo, 0); hi = Math.Max(hi, 0); }
            if (hi == lo) { lo -= 1; hi += 1; }
            double step = Axis.NiceStep(hi - lo);
            return Tuple.Create(Math.Floor(lo / step) * step, Math.Ceiling(hi / step) * step);
        }

        // ------------------------------------------------------------------ layout

        private sealed class Layout
        {
            public Rectangle Plot, Legend, XScroll;
            public List<KeyValuePair<Pane, Rectangle>> Panes = new List<KeyValuePair<Pane, Rectangle>>();
            public List<Rectangle> Titles = new List<Rectangle>();
            public List<KeyValuePair<string, Color>> LegendItems = new List<KeyValuePair<string, Color>>();
            public List<MarkerShape> LegendMarkers = new List<MarkerShape>();
            public int LegendLine;
        }

        private Layout _layout;

        private Layout ComputeLayout(Graphics g, Rectangle client)
        {
            var l = new Layout();
            var rest = Rectangle.Inflate(client, -4, -4);
            // Titles are always stacked at the top of the chart in this stub, whereas ChartFX
            // places each TitleDockable on the side it is docked to.
            foreach (var t in Titles.Items)
            {
                if (string.IsNullOrEmpty(t.Text)) { l.Titles.Add(Rectangle.Empty); continue; }
                var f = t.Font ?? new Font(Font, FontStyle.Bold);
                int h = (int)Math.Ceiling(g.MeasureString(t.Text, f, rest.Width).Height) + 2;
                l.Titles.Add(new Rectangle(rest.X, rest.Y, rest.Width, h));
                rest = Rectangle.FromLTRB(rest.Left, rest.Top + h, rest.Right, rest.Bottom);
            }
            if (LegendBox.Visible)
            {
                for (int s = 0; s < Data.Series; s++)
                {
                    var sa = Series[s];
                    if (!sa.Visible || !LegendBox.SeriesVisible(sa)) continue;
                    l.LegendItems.Add(new KeyValuePair<string, Color>(sa.Text ?? ("Series " + (s + 1)), sa.Color));
                    l.LegendMarkers.Add(GalleryOf(s) == Gallery.Area || GalleryOf(s) == Gallery.Bar ? MarkerShape.Rect : sa.MarkerShape);
                }
                foreach (var ci in LegendBox.CustomItems.Items)
                {
                    l.LegendItems.Add(new KeyValuePair<string, Color>(ci.Text ?? "", ci.Color));
                    l.LegendMarkers.Add(MarkerShape.Rect);
                }
                if (l.LegendItems.Count > 0)
                {
                    int w = 0;
                    foreach (var kv in l.LegendItems) w = Math.Max(w, (int)Math.Ceiling(g.MeasureString(kv.Key, Font).Width));
                    w = Math.Min(w + 26, rest.Width / 2);
                    l.LegendLine = (int)Math.Ceiling(Font.GetHeight(g)) + 4;
                    int h = Math.Min(rest.Height, l.LegendLine * l.LegendItems.Count + 6);
                    // The legend box is always put at the top right, beside the plot, in this
                    // stub; ChartFX lets the LegendBox dock on any side of the chart.
                    l.Legend = new Rectangle(rest.Right - w, rest.Y + 4, w, h);
                    rest = Rectangle.FromLTRB(rest.Left, rest.Top, l.Legend.Left - 6, rest.Bottom);
                }
            }
            int fh = (int)Math.Ceiling(Font.GetHeight(g));
            int left = 0;
            foreach (var p in Panes.Items)
            {
                int labW = 0;
                foreach (var t in AxisLabels(p.AxisY)) labW = Math.Max(labW, (int)Math.Ceiling(g.MeasureString(t.Value, Font).Width));
                left = Math.Max(left, labW + 8 + (string.IsNullOrEmpty(p.AxisY.Title.Text) ? 0 : fh + 4));
            }
            int xLabH = fh + 6;
            if (AxisX.LabelAngle != 0)
            {
                int maxW = 0;
                foreach (var t in AxisLabels(AxisX)) maxW = Math.Max(maxW, (int)Math.Ceiling(g.MeasureString(t.Value, Font).Width));
                xLabH = (int)Math.Ceiling(maxW * Math.Abs(Math.Sin(AxisX.LabelAngle * Math.PI / 180)) + fh * Math.Abs(Math.Cos(AxisX.LabelAngle * Math.PI / 180))) + 6;
            }
            int bottom = xLabH + (string.IsNullOrEmpty(AxisX.Title.Text) ? 0 : fh + 4);
            bool scroll = AxisX.HasScrollView;
            if (scroll) bottom += 12;
            var plot = Rectangle.FromLTRB(rest.Left + left, rest.Top + fh / 2 + 2, rest.Right - fh, rest.Bottom - bottom);
            if (plot.Width < 1) plot.Width = 1;
            if (plot.Height < 1) plot.Height = 1;
            l.Plot = plot;
            if (scroll) l.XScroll = new Rectangle(plot.Left, plot.Bottom + 2, plot.Width, 10);
            int n = Math.Max(1, Panes.Count), gap = n > 1 ? 10 : 0;
            int ph = (plot.Height - gap * (n - 1)) / n;
            for (int i = 0; i < Panes.Count; i++)
            {
                var pr = new Rectangle(plot.Left, plot.Top + i * (ph + gap), plot.Width, Math.Max(1, ph));
                l.Panes.Add(new KeyValuePair<Pane, Rectangle>(Panes[i], pr));
            }
            return l;
        }

        private Layout GetLayout()
        {
            if (_layout == null)
                using (var bmp = new Bitmap(1, 1))
                using (var g = Graphics.FromImage(bmp))
                    _layout = ComputeLayout(g, ClientRectangle);
            return _layout;
        }

        private Rectangle PaneRect(Layout l, Pane p)
        {
            foreach (var kv in l.Panes)
                if (ReferenceEquals(kv.Key, p)) return kv.Value;
            return l.Plot;
        }

        internal List<KeyValuePair<double, string>> AxisLabels(Axis ax)
        {
            var list = new List<KeyValuePair<double, string>>();
            double min, max;
            ax.ViewRange(out min, out max);
            if (!(max > min)) return list;
            double step = ax.Step;
            if (!(step > 0) || (max - min) / step > 100) step = Axis.NiceStep(max - min);
            double start = Math.Ceiling(min / step - 1e-9) * step;
            for (double v = start; v <= max + step * 1e-9; v += step)
            {
                double r = Math.Abs(v) < step * 1e-9 ? 0 : v;
                list.Add(new KeyValuePair<double, string>(r, ax.LabelsFormat.FormatValue(r, step)));
            }
            return list;
        }

        private static float Map(double v, double min, double max, float a, float b)
        {
            if (max == min) return (a + b) / 2;
            return (float)(a + (v - min) / (max - min) * (b - a));
        }

        private PointF ToPixel(Layout l, Pane pane, double x, double y)
        {
            var r = PaneRect(l, pane);
            double xmin, xmax, ymin, ymax;
            AxisX.ViewRange(out xmin, out xmax);
            pane.AxisY.ViewRange(out ymin, out ymax);
            return new PointF(Map(x, xmin, xmax, r.Left, r.Right), Map(y, ymin, ymax, r.Bottom, r.Top));
        }

        // ------------------------------------------------------------------ painting

        protected override void OnResize(EventArgs e)
        {
            _layout = null;
            base.OnResize(e);
        }

        public new void Invalidate()
        {
            _layout = null;
            base.Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Draw(e.Graphics, ClientRectangle);
            base.OnPaint(e);
        }

        private void Draw(Graphics g, Rectangle client)
        {
            g.SmoothingMode = SmoothingMode.AntiAlias;
            var l = ComputeLayout(g, client);
            _layout = l;
            using (var b = new SolidBrush(BackColor)) g.FillRectangle(b, client);
            Background?.Paint(g, client);

            for (int i = 0; i < Titles.Items.Count; i++)
            {
                var t = Titles.Items[i];
                if (l.Titles[i].IsEmpty) continue;
                using (var f = new Font(Font, FontStyle.Bold))
                using (var br = new SolidBrush(t.TextColor.IsEmpty ? ForeColor : t.TextColor))
                using (var sf = new StringFormat { Alignment = StringAlignment.Center })
                    g.DrawString(t.Text, t.Font ?? f, br, l.Titles[i], sf);
            }

            foreach (var kv in l.Panes) DrawPane(g, l, kv.Key, kv.Value);
            DrawXAxis(g, l);
            DrawLegend(g, l);
        }

        private void DrawPane(Graphics g, Layout l, Pane pane, Rectangle r)
        {
            if (pane.Background != null) pane.Background.Paint(g, r);
            else using (var b = new SolidBrush(pane.BackColor.IsEmpty ? Color.White : pane.BackColor)) g.FillRectangle(b, r);

            double xmin, xmax, ymin, ymax;
            AxisX.ViewRange(out xmin, out xmax);
            pane.AxisY.ViewRange(out ymin, out ymax);

            // Sections lie under the grid and the data.
            foreach (var sec in AxisX.Sections.Items)
            {
                if (!sec.Visible) continue;
                float a = Map(Math.Max(xmin, sec.From), xmin, xmax, r.Left, r.Right), b = Map(Math.Min(xmax, sec.To), xmin, xmax, r.Left, r.Right);
                if (b <= a) continue;
                using (var br = new SolidBrush(sec.BackColor)) g.FillRectangle(br, a, r.Top, b - a, r.Height);
                if (!string.IsNullOrEmpty(sec.Text)) g.DrawString(sec.Text, Font, Brushes.Black, a + 2, r.Top + 2);
            }
            foreach (var sec in pane.AxisY.Sections.Items)
            {
                if (!sec.Visible) continue;
                float a = Map(Math.Min(ymax, sec.To), ymin, ymax, r.Bottom, r.Top), b = Map(Math.Max(ymin, sec.From), ymin, ymax, r.Bottom, r.Top);
                if (b <= a) continue;
                using (var br = new SolidBrush(sec.BackColor)) g.FillRectangle(br, r.Left, a, r.Width, b - a);
            }

            // Horizontal grid lines and Y labels.
            using (var gridPen = new Pen(Color.Gainsboro))
            using (var fore = new SolidBrush(ForeColor))
            {
                foreach (var t in AxisLabels(pane.AxisY))
                {
                    float y = Map(t.Key, ymin, ymax, r.Bottom, r.Top);
                    g.DrawLine(gridPen, r.Left, y, r.Right, y);
                    var sz = g.MeasureString(t.Value, Font);
                    g.DrawString(t.Value, Font, fore, r.Left - sz.Width - 4, y - sz.Height / 2);
                }
                if (!string.IsNullOrEmpty(pane.AxisY.Title.Text))
                {
                    var st = g.Save();
                    g.TranslateTransform(r.Left - GetLayoutLeftOffset(g, pane), r.Top + r.Height / 2f);
                    g.RotateTransform(-90);
                    using (var sf = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
                        g.DrawString(pane.AxisY.Title.Text, Font, fore, new RectangleF(-r.Height / 2f, -Font.Height, r.Height, Font.Height * 2), sf);
                    g.Restore(st);
                }
                if (!string.IsNullOrEmpty(pane.Title.Text))
                    g.DrawString(pane.Title.Text, Font, fore, r.Left + 4, r.Top + 2);
            }
            foreach (var cg in pane.AxisY.CustomGridLines.Items)
            {
                if (cg.Value < ymin || cg.Value > ymax) continue;
                float y = Map(cg.Value, ymin, ymax, r.Bottom, r.Top);
                using (var p = new Pen(cg.Color, Math.Max((short)1, cg.Width)) { DashStyle = cg.Style }) g.DrawLine(p, r.Left, y, r.Right, y);
                if (!string.IsNullOrEmpty(cg.Text))
                    using (var br = new SolidBrush(cg.Color)) g.DrawString(cg.Text, Font, br, r.Right - g.MeasureString(cg.Text, Font).Width - 2, y - Font.Height - 1);
            }

            var state = g.Save();
            g.SetClip(r);
            DrawSeries(g, l, pane, r);
            g.Restore(state);
            g.DrawRectangle(Pens.Gray, r.X, r.Y, r.Width - 1, r.Height - 1);
        }

        private float GetLayoutLeftOffset(Graphics g, Pane pane)
        {
            int labW = 0;
            foreach (var t in AxisLabels(pane.AxisY)) labW = Math.Max(labW, (int)Math.Ceiling(g.MeasureString(t.Value, Font).Width));
            return labW + 8 + Font.Height / 2f;
        }

        private Color PointColor(int s, int p, double y, Color seriesColor)
        {
            var pa = Points.Find(s, p);
            if (pa != null && !pa.Color.IsEmpty) return pa.Color;
            var c = ConditionalAttributes.Match(y);
            if (c != null && !c.Color.IsEmpty) return c.Color;
            return seriesColor;
        }

        private Brush PointBrush(int s, int p, double y, Color seriesColor, bool dim)
        {
            var pa = Points.Find(s, p);
            if (pa == null || pa.Color.IsEmpty)
            {
                var c = ConditionalAttributes.Match(y);
                if (c != null) return c.CreateBrush();
            }
            var col = PointColor(s, p, y, seriesColor);
            return new SolidBrush(dim ? Color.FromArgb(Math.Min(col.A, (byte)60), col) : col);
        }

        private void DrawSeries(Graphics g, Layout l, Pane pane, Rectangle r)
        {
            double ymin, ymax;
            pane.AxisY.ViewRange(out ymin, out ymax);
            double baseY = Math.Max(ymin, Math.Min(ymax, 0));
            var barSeries = new List<int>();
            for (int s = 0; s < Data.Series; s++)
                if (Series[s].Visible && ReferenceEquals(PaneOf(s), pane) && GalleryOf(s) == Gallery.Bar) barSeries.Add(s);
            double xmin, xmax;
            AxisX.ViewRange(out xmin, out xmax);
            bool dimming = Highlight.Dimmed && Highlight.Items.Count > 0;

            for (int s = 0; s < Data.Series; s++)
            {
                var sa = Series[s];
                if (!sa.Visible || !ReferenceEquals(PaneOf(s), pane)) continue;
                var gal = GalleryOf(s);
                bool hasX = Data.HasX(s);
                var pts = new List<KeyValuePair<int, PointF>>();
                for (int p = 0; p < Data.Points; p++)
                {
                    double y = Data.YValues[s, p];
                    double x = XOf(s, p, hasX);
                    if (double.IsNaN(y) || double.IsNaN(x)) { pts.Add(new KeyValuePair<int, PointF>(-1, PointF.Empty)); continue; }
                    var px = ToPixel(l, pane, x, y);
                    px = new PointF(Math.Max(-1e5f, Math.Min(1e5f, px.X)), Math.Max(-1e5f, Math.Min(1e5f, px.Y)));
                    pts.Add(new KeyValuePair<int, PointF>(p, px));
                }
                switch (gal)
                {
                    case Gallery.Bar:
                    {
                        int slot = barSeries.IndexOf(s), count = Math.Max(1, barSeries.Count);
                        float unit = Math.Abs(Map(1, 0, xmax - xmin, 0, r.Width));
                        float total = unit * 0.7f, w = total / count;
                        float by = Map(baseY, ymin, ymax, r.Bottom, r.Top);
                        foreach (var kv in pts)
                        {
                            if (kv.Key < 0) continue;
                            float x0 = kv.Value.X - total / 2 + w * slot;
                            var rect = RectangleF.FromLTRB(x0, Math.Min(kv.Value.Y, by), x0 + w, Math.Max(kv.Value.Y, by));
                            bool dim = dimming && !Highlight.IsHighlighted(s, kv.Key);
                            using (var br = PointBrush(s, kv.Key, Data.YValues[s, kv.Key], sa.Color, dim)) g.FillRectangle(br, rect);
                            g.DrawRectangle(Highlight.IsHighlighted(s, kv.Key) ? Pens.Black : Pens.DimGray, rect.X, rect.Y, rect.Width, rect.Height);
                        }
                        break;
                    }
                    case Gallery.Area:
                    {
                        float by = Map(baseY, ymin, ymax, r.Bottom, r.Top);
                        for (int i = 0; i + 1 < pts.Count; i++)
                        {
                            var a = pts[i];
                            var b = pts[i + 1];
                            if (a.Key < 0 || b.Key < 0) continue;
                            var poly = new[] { a.Value, b.Value, new PointF(b.Value.X, by), new PointF(a.Value.X, by) };
                            using (var br = PointBrush(s, a.Key, Data.YValues[s, a.Key], sa.Color, false)) g.FillPolygon(br, poly);
                        }
                        using (var pen = new Pen(ControlPaint.Dark(Color.FromArgb(255, sa.Color)))) DrawLines(g, pen, pts, false, false);
                        break;
                    }
                    // Any gallery not handled above is drawn as lines with markers, so types such
                    // as pie come out as line charts here. ChartFX draws each gallery type in its
                    // own way.
                    default:
                    {
                        if (gal != Gallery.Scatter)
                            using (var pen = new Pen(sa.Color, 2)) DrawLines(g, pen, pts, gal == Gallery.Step, gal == Gallery.Curve);
                        var shape = sa.MarkerShape;
                        if (gal == Gallery.Scatter && shape == MarkerShape.None) shape = MarkerShape.Circle;
                        foreach (var kv in pts)
                        {
                            if (kv.Key < 0) continue;
                            bool hil = Highlight.IsHighlighted(s, kv.Key);
                            var pa = Points.Find(s, kv.Key);
                            var sh = pa?.MarkerShape ?? shape;
                            if (sh == MarkerShape.None && !hil) continue;
                            if (sh == MarkerShape.None) sh = MarkerShape.Circle;
                            bool dim = dimming && !hil;
                            var col = PointColor(s, kv.Key, Data.YValues[s, kv.Key], sa.Color);
                            if (dim) col = Color.FromArgb(60, col);
                            DrawMarker(g, sh, kv.Value, Math.Max((short)2, sa.MarkerSize) + (hil ? 3 : 0), col, hil);
                        }
                        break;
                    }
                }
                if (sa.PointLabels.Visible || AllSeries.PointLabels.Visible) DrawPointLabels(g, pane, s, pts);
            }
        }

        private static void DrawLines(Graphics g, Pen pen, List<KeyValuePair<int, PointF>> pts, bool step, bool curve)
        {
            var run = new List<PointF>();
            Action flush = () =>
            {
                if (run.Count >= 2)
                {
                    if (curve) g.DrawCurve(pen, run.ToArray());
                    else if (step)
                    {
                        var st = new List<PointF>();
                        for (int i = 0; i < run.Count; i++)
                        {
                            if (i > 0) st.Add(new PointF(run[i].X, run[i - 1].Y));
                            st.Add(run[i]);
                        }
                        g.DrawLines(pen, st.ToArray());
                    }
                    else g.DrawLines(pen, run.ToArray());
                }
                run.Clear();
            };
            foreach (var kv in pts)
            {
                if (kv.Key < 0) { flush(); continue; }
                run.Add(kv.Value);
            }
            flush();
        }

        private static void DrawMarker(Graphics g, MarkerShape shape, PointF c, int size, Color color, bool outline)
        {
            float h = size;
            using (var b = new SolidBrush(color))
            using (var p = new Pen(outline ? Color.Black : ControlPaint.Dark(Color.FromArgb(255, color)), outline ? 2 : 1))
            {
                switch (shape)
                {
                    case MarkerShape.Circle:
                        g.FillEllipse(b, c.X - h, c.Y - h, 2 * h, 2 * h);
                        g.DrawEllipse(p, c.X - h, c.Y - h, 2 * h, 2 * h);
                        break;
                    case MarkerShape.Triangle:
                    {
                        var pts = new[] { new PointF(c.X, c.Y - h), new PointF(c.X + h, c.Y + h), new PointF(c.X - h, c.Y + h) };
                        g.FillPolygon(b, pts);
                        g.DrawPolygon(p, pts);
                        break;
                    }
                    case MarkerShape.Diamond:
                    {
                        var pts = new[] { new PointF(c.X, c.Y - h), new PointF(c.X + h, c.Y), new PointF(c.X, c.Y + h), new PointF(c.X - h, c.Y) };
                        g.FillPolygon(b, pts);
                        g.DrawPolygon(p, pts);
                        break;
                    }
                    case MarkerShape.Cross:
                        using (var cp = new Pen(color, 2))
                        {
                            g.DrawLine(cp, c.X - h, c.Y - h, c.X + h, c.Y + h);
                            g.DrawLine(cp, c.X - h, c.Y + h, c.X + h, c.Y - h);
                        }
                        break;
                    default:
                        g.FillRectangle(b, c.X - h, c.Y - h, 2 * h, 2 * h);
                        g.DrawRectangle(p, c.X - h, c.Y - h, 2 * h, 2 * h);
                        break;
                }
            }
        }

        private void DrawPointLabels(Graphics g, Pane pane, int s, List<KeyValuePair<int, PointF>> pts)
        {
            double ymin, ymax;
            pane.AxisY.ViewRange(out ymin, out ymax);
            double step = pane.AxisY.Step;
            using (var br = new SolidBrush(ForeColor))
                foreach (var kv in pts)
                {
                    if (kv.Key < 0) continue;
                    string text = pane.AxisY.LabelsFormat.FormatValue(Data.YValues[s, kv.Key], step);
                    var e = new PointLabelEventArgs(s, kv.Key, text);
                    GetPointLabel?.Invoke(this, e);
                    if (string.IsNullOrEmpty(e.Text)) continue;
                    var sz = g.MeasureString(e.Text, Font);
                    g.DrawString(e.Text, Font, br, kv.Value.X - sz.Width / 2, kv.Value.Y - sz.Height - 3);
                }
        }

        private void DrawXAxis(Graphics g, Layout l)
        {
            var last = l.Panes.Count > 0 ? l.Panes[l.Panes.Count - 1].Value : l.Plot;
            double xmin, xmax;
            AxisX.ViewRange(out xmin, out xmax);
            using (var gridPen = new Pen(Color.FromArgb(60, Color.Gray)))
            using (var fore = new SolidBrush(ForeColor))
            {
                float lastEnd = float.NegativeInfinity;
                foreach (var t in AxisLabels(AxisX))
                {
                    float x = Map(t.Key, xmin, xmax, last.Left, last.Right);
                    foreach (var kv in l.Panes) g.DrawLine(gridPen, x, kv.Value.Top, x, kv.Value.Bottom);
                    var sz = g.MeasureString(t.Value, Font);
                    if (AxisX.LabelAngle == 0)
                    {
                        if (x - sz.Width / 2 < lastEnd) continue;
                        g.DrawString(t.Value, Font, fore, x - sz.Width / 2, last.Bottom + 3 + (l.XScroll.IsEmpty ? 0 : 12));
                        lastEnd = x + sz.Width / 2 + 4;
                    }
                    else
                    {
                        var st = g.Save();
                        g.TranslateTransform(x, last.Bottom + 4 + (l.XScroll.IsEmpty ? 0 : 12));
                        g.RotateTransform(-AxisX.LabelAngle);
                        g.DrawString(t.Value, Font, fore, -sz.Width, 0);
                        g.Restore(st);
                    }
                }
                if (!string.IsNullOrEmpty(AxisX.Title.Text))
                    using (var sf = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Far })
                        g.DrawString(AxisX.Title.Text, Font, fore, new RectangleF(last.Left, last.Bottom, last.Width, ClientSize.Height - last.Bottom - 4), sf);
            }
            if (!l.XScroll.IsEmpty)
            {
                g.FillRectangle(SystemBrushes.ControlLight, l.XScroll);
                g.FillRectangle(SystemBrushes.ControlDark, ThumbRect(l));
            }
        }

        private RectangleF ThumbRect(Layout l)
        {
            double vmin, vmax;
            AxisX.ViewRange(out vmin, out vmax);
            double min = AxisX.Min, max = AxisX.Max;
            float a = Map(vmin, min, max, l.XScroll.Left, l.XScroll.Right), b = Map(vmax, min, max, l.XScroll.Left, l.XScroll.Right);
            return new RectangleF(a, l.XScroll.Top + 1, Math.Max(6, b - a), l.XScroll.Height - 2);
        }

        private void DrawLegend(Graphics g, Layout l)
        {
            if (l.Legend.IsEmpty) return;
            g.FillRectangle(Brushes.White, l.Legend);
            g.DrawRectangle(Pens.Gray, l.Legend.X, l.Legend.Y, l.Legend.Width - 1, l.Legend.Height - 1);
            int y = l.Legend.Y + 3;
            using (var fore = new SolidBrush(ForeColor))
                for (int i = 0; i < l.LegendItems.Count; i++)
                {
                    if (y + l.LegendLine > l.Legend.Bottom + 2) break;
                    var kv = l.LegendItems[i];
                    DrawMarker(g, l.LegendMarkers[i] == MarkerShape.None ? MarkerShape.Rect : l.LegendMarkers[i], new PointF(l.Legend.X + 10, y + l.LegendLine / 2f - 1), 5, kv.Value, false);
                    g.DrawString(kv.Key, Font, fore, l.Legend.X + 20, y);
                    y += l.LegendLine;
                }
        }

        // ------------------------------------------------------------------ hit testing

        /// <summary>The point under a pixel: within a few pixels of a marker or line vertex, or
        /// inside a bar.</summary>
        private bool HitPoint(Point at, out int series, out int point)
        {
            series = point = -1;
            var l = GetLayout();
            double best = 6;
            double xmin, xmax;
            AxisX.ViewRange(out xmin, out xmax);
            for (int s = 0; s < Data.Series; s++)
            {
                if (!Series[s].Visible) continue;
                var pane = PaneOf(s);
                var r = PaneRect(l, pane);
                if (!r.Contains(at)) continue;
                bool hasX = Data.HasX(s);
                bool bar = GalleryOf(s) == Gallery.Bar;
                float half = bar ? Math.Abs(Map(1, 0, xmax - xmin, 0, r.Width)) * 0.35f : 0;
                for (int p = 0; p < Data.Points; p++)
                {
                    double y = Data.YValues[s, p];
                    if (double.IsNaN(y)) continue;
                    var px = ToPixel(l, pane, XOf(s, p, hasX), y);
                    double d;
                    if (bar)
                    {
                        double ymin, ymax;
                        pane.AxisY.ViewRange(out ymin, out ymax);
                        float by = Map(Math.Max(ymin, Math.Min(ymax, 0)), ymin, ymax, r.Bottom, r.Top);
                        bool inside = at.X >= px.X - half && at.X <= px.X + half && at.Y >= Math.Min(px.Y, by) && at.Y <= Math.Max(px.Y, by);
                        d = inside ? 0 : double.MaxValue;
                    }
                    else
                    {
                        d = Math.Sqrt((at.X - px.X) * (at.X - px.X) + (at.Y - px.Y) * (at.Y - px.Y));
                    }
                    if (d < best)
                    {
                        best = d;
                        series = s;
                        point = p;
                    }
                }
            }
            return series >= 0;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_draggingScroll)
            {
                var l = GetLayout();
                double min = AxisX.Min, max = AxisX.Max;
                double delta = (e.X - _dragStartX) * (max - min) / Math.Max(1, l.XScroll.Width);
                double vmin, vmax;
                AxisX.ViewRange(out vmin, out vmax);
                double w = vmax - vmin;
                double nmin = Math.Max(min, Math.Min(max - w, _dragViewMin + delta));
                AxisX.SetScrollView(nmin, nmin + w);
                return;
            }
            int s, p;
            bool hit = HitPoint(e.Location, out s, out p);
            if (s == _tipSeries && p == _tipPoint) return;
            _tipSeries = s;
            _tipPoint = p;
            if (!hit)
            {
                _tip.SetToolTip(this, null);
                return;
            }
            string text = (Series[s].Text ?? ("Series " + (s + 1))) + ": " + AxisY.LabelsFormat.FormatValue(Data.YValues[s, p], PaneOf(s).AxisY.Step);
            var args = new GetTipEventArgs(HitType.Point, s, p, text);
            GetTip?.Invoke(this, args);
            _tip.SetToolTip(this, string.IsNullOrEmpty(args.Text) ? null : args.Text);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            var l = GetLayout();
            if (e.Button == MouseButtons.Left && !l.XScroll.IsEmpty && l.XScroll.Contains(e.Location))
            {
                double vmin, vmax;
                AxisX.ViewRange(out vmin, out vmax);
                _draggingScroll = true;
                _dragStartX = e.X;
                _dragViewMin = vmin;
                Capture = true;
            }
            else if (e.Button == MouseButtons.Right && ContextMenuStrip == null && Commands[CommandId.Gallery].Enabled)
            {
                _galleryMenu.Show(this, e.Location);
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (_draggingScroll)
            {
                _draggingScroll = false;
                Capture = false;
            }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            int s, p;
            bool hit = HitPoint(e.Location, out s, out p);
            // Only Point or Background is reported here, so a click on the legend, an axis or a
            // title also arrives as Background. ChartFX reports the element that was hit. In the
            // same way, GetTip is raised only over points.
            MouseClick?.Invoke(this, new HitTestEventArgs(e, hit ? HitType.Point : HitType.Background, s, p));
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            _tipSeries = _tipPoint = -2;
            _tip.Hide(this);
        }
    }
}
