using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using C1.Chart.Extended;

namespace C1.Chart
{
    /// <summary>
    /// Implements rendering of a <see cref="PieChartBase"/> using the
    /// specified <see cref="IRenderEngine"/>.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class PieRenderer : ChartRendererBase
    {
        #region fields
        private IPieChart _chart;
        private _Point _center;
        private _Rect _plotRect;
        private _Rect _originalChartRect;
        private double _radius;
        private PieLabelRenderer _dataLabelsRenderer;
        private List<IHitArea> _myAreas = new List<IHitArea>();

        /// <summary>
        /// Gets the pie chart bound to this renderer.
        /// </summary>
        protected IPieChart Chart
        {
            get { return _chart; }
        }
        #endregion

        #region ctor

        /// <summary>
        /// Initializes a new instance of the <see cref="PieRenderer"/> class.
        /// </summary>
        /// <param name="chart">The Chart instance.</param>
        public PieRenderer(IPieChart chart)
            : base(chart)
        {
            _chart = chart;
            _dataLabelsRenderer = new PieLabelRenderer(chart, this);
        }
        #endregion

        #region implementation of IChartRenderer
        /// <summary>
        /// Renders the chart using the specified <see cref="IRenderEngine"/>.
        /// </summary>
        /// <param name="chart"></param>
        /// <param name="engine"></param>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="w"></param>
        /// <param name="h"></param>
        public override void RenderChart(IChartBase chart, IRenderEngine engine, double x, double y, double w, double h)
        {
            Render((IRenderEngine2)engine, (int)x, (int)y, (int)w, (int)h);
        }
        #endregion

        #region implementation
        /// <summary>
        /// Renders a pie chart using the specified <see cref="IRenderEngine"/>.
        /// </summary>
        /// <param name="engine">The render engine to use.</param>
        /// <param name="w">The chart's width.</param>
        /// <param name="h">The chart's height.</param>
        public void Render(IRenderEngine2 engine, int w, int h)
        {
            Render(engine, 0, 0, w, h);
        }

        /// <summary>
        /// Renders a pie chart using the specified <see cref="IRenderEngine"/>.
        /// </summary>
        /// <param name="engine">The render engine to use.</param>
        /// <param name="x">The chart's X position.</param>
        /// <param name="y">The chart's Y position.</param>
        /// <param name="w">The chart's width.</param>
        /// <param name="h">The chart's height.</param>
        public void Render(IRenderEngine2 engine, int x, int y, int w, int h)
        {
            // A zero width or height leaves nothing to draw, and the radius and group layout below
            // would also break down on an empty area.
            if (w == 0 || h == 0)
                return;

            // Start from the full size and then shift by x and y, so the rectangle keeps its size
            // and only moves.
            var chartRect = new _Rect(0, 0, w, h);
            chartRect.Left += x;
            chartRect.Top += y;
            // render title
            chartRect = DrawTitle(engine, chartRect, _chart.Header, false);
            chartRect = DrawTitle(engine, chartRect, _chart.Footer, true);

            // render legend
            var legend = _chart.Legend;
            chartRect = MeasureLegend(engine, legend, chartRect);

            // data label margin
            var dataLabel = _chart.DataLabel;
            bool hasDataLabel = dataLabel != null && !string.IsNullOrEmpty(dataLabel.Content) && dataLabel.Position != PieLabelPosition.None;
            // Base margin of 20 around the pie. For outside labels a positive Offset is added on
            // top; for example, Offset 10 gives 30 on every side.
            double offset = 20;
            if (hasDataLabel && dataLabel.Offset > 0 && dataLabel.Position == PieLabelPosition.Outside)
            {
                offset += dataLabel.Offset;
            }
            // With automatic labels the margin grows by the widest label, but never beyond a
            // quarter of the smaller side. For example, on a 400x300 area the cap is 75.
            if (hasDataLabel && dataLabel.Position == PieLabelPosition.Auto)
            {
                offset += _dataLabelsRenderer.AutoLabelOffset(engine, chartRect);
                double maxOffset = 0.25 * Math.Min(chartRect.Width, chartRect.Height);
                offset = Math.Min(offset, maxOffset);
            }
            var margin = new _Margin { Left = offset, Top = offset, Right = offset, Bottom = offset };

            // This keeps the rectangle as it is after titles and legend but before the label
            // margin is taken off; ChartRect exposes it to the label renderer.
            _originalChartRect = chartRect;
            // shrink for margin
            chartRect = margin.Apply(chartRect);

            // render area
            _chart.OnRendering(engine, w, h);
            Areas.Clear();

            var mpie = RenderUtils.AsMultiPie(_chart);
            if (mpie != null)
            {
                var igroups = mpie.NGroups;
                if (igroups > 1)
                {
                    var groupRects = CalcGroupRects(chartRect, igroups);
                    // All groups share the tallest group-name height (text height plus 22), so the
                    // pies in every cell start at the same offset and keep the same size.
                    double groupNameHeight = 0d;
                    var st = GetGroupNameStyle();
                    engine.SetFont(st.Font);
                    for (var i = 0; i < igroups; i++)
                    {
                        var groupName = mpie.GetGroupName(i);
                        if (!string.IsNullOrEmpty(groupName))
                        {
                            groupNameHeight = Math.Max(groupNameHeight, engine.MeasureString(groupName).Height + 22);
                        }
                    }
                    // Groups are drawn before their names, so the names paint over the top strip
                    // of each cell.
                    for (var i = 0; i < igroups; i++)
                    {
                        _Rect r = groupRects[i];
                        r.Top += groupNameHeight;
                        r.Height -= groupNameHeight;
                        RenderGroup(engine, r, mpie.GetValues(i), i);
                    }

                    if (groupNameHeight > 0d)
                    {
                        engine.SetFill(st.Stroke);
                        engine.SetFont(st.Font);
                        for (var i = 0; i < igroups; i++)
                        {
                            var groupName = mpie.GetGroupName(i);
                            if (!string.IsNullOrEmpty(groupName))
                            {
                                var r = groupRects[i];
                                // A name too wide for its cell is cut with an ellipsis at the end,
                                // then centred horizontally at the top of the cell.
                                groupName = RenderUtils.Compact(engine, groupName, r.Width, EllipsisFormat.End);
                                var sz = engine.MeasureString(groupName);
                                engine.DrawString(groupName, new _Point(r.Left + 0.5 * (r.Width - sz.Width), r.Top));
                            }
                        }
                    }
                }
                else
                {
                    RenderGroup(engine, chartRect, GetValues(), 0);
                }
            }
            else
            {
                RenderGroup(engine, chartRect, GetValues(), 0);
            }
            // The plot rectangle is stored only after the groups are drawn, and it is the
            // rectangle with the margin taken off, not a single group cell.
            _plotRect = chartRect;
            if (hasDataLabel)
            {
                _dataLabelsRenderer.Render(engine);
            }

            // render legend
            if (legend.Position != Position.None)
            {
                // The legend is rendered even when its position is None, with Position.None passed
                // in instead.
                legend.Render(engine, LegendPosition, LegendRect);
            }
            else
            {
                legend.Render(engine, Position.None, LegendRect);
            }
            _chart.OnRendered(engine, w, h);
        }

        /// <summary>
        /// The group-name style uses the "Header" style merged with the default style. When the
        /// header has no stroke, its fill becomes the stroke, because group names are drawn with
        /// the stroke brush.
        /// </summary>
        private _Style GetGroupNameStyle()
        {
            var style = ((IStyleProvider)ChartBase).GetStyle(null);
            var groupNameStyle = ((IStyleProvider)ChartBase).GetStyle("Header");
            if (groupNameStyle == null)
            {
                groupNameStyle = style;
            }
            else
            {
                if (groupNameStyle.Stroke == null)
                {
                    groupNameStyle.Stroke = groupNameStyle.Fill;
                }
                groupNameStyle = groupNameStyle.Combine(style);
            }
            return groupNameStyle;
        }


        public List<IHitArea> Areas
        {
            get { return _myAreas; }
        }

        public double Radius { get { return _radius; } }
        public _Point Center { get { return _center; } }

        public _Rect ChartRect { get { return _originalChartRect; } }
        public _Rect PlotRect { get { return _plotRect; } }

        /// <summary>
        /// Animated charts can change the raw values, for example to scale them during an
        /// animation, before they are drawn.
        /// </summary>
        private double[] GetValues()
        {
            var values = _chart.GetValues();
            var animChart = _chart as IAnimatedPieChart;
            if (animChart != null)
            {
                values = animChart.TransformValues(values);
            }
            return values;
        }

        /// <summary>
        /// Calculates an array of rectangles for serie groups.
        /// </summary>
        /// <param name="pr">The parent rectangle.</param>
        /// <param name="num">The number of groups.</param>
        /// <returns>An array of rectangles.</returns>
        private List<_Rect> CalcGroupRects(_Rect pr, int num)
        {
            // find best layout
            int amaxWidth = 0;
            int acols = num;
            int arows = 1;
            int atitleMargin = 0;
            for (var prows = 1; prows <= num; prows++)
            {
                // This is a ceiling division: the number of cells needed along the other side so
                // that prows of them hold num groups.
                int pcols = (int)Math.Floor((num + prows - 1d) / prows);
                int pwidthByW = (int)Math.Floor(pr.Width / prows);
                int pwidthByH = (int)Math.Floor(pr.Height / pcols);
                pwidthByH -= atitleMargin;
                int pwidth = pwidthByW;
                if (pwidthByH < pwidthByW)
                {
                    pwidth = pwidthByH;
                }
                if (pwidth > amaxWidth)
                {
                    amaxWidth = pwidth;
                    // The winning values are stored with their names swapped (acols takes prows).
                    // The layout loop below uses acols along X and arows along Y.
                    acols = prows;
                    arows = pcols;
                }
            }

            // layout rectangles
            var rects = new List<_Rect>();
            double pmargin = 8;
            // px and py centre the whole grid inside pr. Each cell is then shrunk by an 8-pixel
            // margin on every side.
            double px = 0.5 * (pr.Width - amaxWidth * acols);
            double py = 0.5 * (pr.Height - (amaxWidth + atitleMargin) * arows);

            for (var ty = 0; ty < arows; ty++)
            {
                for (var tx = 0; tx < acols; tx++)
                {
                    rects.Add(new _Rect(
                        pr.Left + amaxWidth * tx + pmargin + px,
                        pr.Top + (amaxWidth + atitleMargin) * ty + pmargin + py + atitleMargin,
                        amaxWidth - 2 * pmargin,
                        amaxWidth - 2 * pmargin));
                }
            }
            return rects;
        }

        /// <summary>
        /// Renders one serie of pie in the specified <see cref="_Rect"/>.
        /// </summary>
        /// <param name="engine">The <see cref="IRenderEngine"/> to use.</param>
        /// <param name="r">The rectangle.</param>
        /// <param name="vals">The series values.</param>
        /// <param name="igr">The serie index.</param>
        private void RenderGroup(IRenderEngine2 engine, _Rect r, double[] vals, int igr = 0)
        {
            // A null value array draws nothing and leaves the radius and center as they were.
            if (vals == null)
                return;

            // count items
            int nv = vals.Length;

            // compute the sum of all values
            double sum = GetSum(vals);

            // get the start angle
            double startAngle = _chart.StartAngle + 180; // in degrees
            bool reversed = _chart.Reversed;

            // compute the inner radius as interpolation between zero and the external radius
            double innerRadius = _chart.InnerRadius;
            // InnerRadius is a fraction of the outer radius, clamped to 0..1. 0 gives a full pie
            // and 1 gives an empty ring.
            if (innerRadius < 0)
                innerRadius = 0;
            else if (innerRadius > 1)
                innerRadius = 1;

            // compute offset in pixel (0 = no offset)
            double offset = _chart.Offset;

            // rotate selected element to its top
            double selOffset = _chart.SelectedItemOffset;
            var selIndex = _chart.SelectedIndex;
            if (selIndex >= 0 && selIndex < nv)
            {
                double v = vals[selIndex];
                var selAlign = _chart.SelectedItemPosition;
                // The chart is turned so the middle of the selected slice points to Left, Top or
                // Bottom. Right uses 0 degrees. Auto, None and invalid values keep the normal
                // start angle.
                if (selAlign != Position.Auto && selAlign != Position.None && DataUtils.IsValid(v))
                {
                    double selAngle = 0;
                    if (selAlign == Position.Left)
                    {
                        selAngle = 180;
                    }
                    else if (selAlign == Position.Top)
                    {
                        selAngle = reversed ? 90 : -90;
                    }
                    else if (selAlign == Position.Bottom)
                    {
                        selAngle = reversed ? -90 : 90;
                    }
                    // Subtracting how far the slice's middle lies from the start brings that
                    // middle to selAngle. In reversed charts the whole value is then mirrored.
                    selAngle -= GetRotation(selIndex, vals);
                    if (reversed)
                        selAngle = -selAngle;
                    // This value stays in degrees and is converted to radians together with the
                    // normal start angle below.
                    startAngle = selAngle;
                }
            }

            // When the total is zero or less, nothing is drawn and no hit areas are added, because
            // every sweep would divide by the sum.
            if (sum > 0)
            {
                double radStartAngle = startAngle * Math.PI / 180; // in radians
                double cx = r.Left + 0.5 * r.Width; // center of rectangle
                double cy = r.Top + 0.5 * r.Height;
                double radius = Math.Min(0.5 * r.Width, 0.5 * r.Height);
                // The radius is kept at least 1. HitTest treats a radius of 1 or less as a sign
                // that the plot may be too small, and tests the slices anyway.
                if (radius < 1)
                    radius = 1;

                _center = new _Point(cx, cy);

                // used for calculation of serie with selected item
                // serie with no selected item will not be affected by it
                double maxOffset = Math.Max(offset, selOffset);
                if (maxOffset > 0)
                {
                    radius /= (1 + maxOffset);
                    offset *= radius;
                }

                if (_chart.DataLabel.Position == PieLabelPosition.Outside)
                {
                    var labelSize = CalcMaxLabelSize(engine);
                    // Outside labels take space equal to the largest label side, but the radius
                    // never drops below 50.
                    radius = Math.Max(50, radius - Math.Max(labelSize.Width, labelSize.Height));
                }

                _radius = radius;
                var irad = innerRadius * radius;

                // render pie
                RenderPie(engine, vals, radius, irad, radStartAngle, offset, igr);
            }
        }

        public virtual double GetSum(double[] vals = null)
        {
            if (vals == null)
                vals = GetValues();
            return vals.Select(v => Math.Abs(v)).Where(val => DataUtils.IsValid(val)).Sum();
        }

        private _Size CalcMaxLabelSize(IRenderEngine engine)
        {
            var ret = new _Size();
            var style = ((IStyleProvider)_chart.DataLabel).GetStyle(null);
            engine.SetFont(style.Font);
            var mp = RenderUtils.AsMultiPie(_chart);
            var vals = _chart.GetValues();
            // For a multi-pie chart, the count of points runs over every group, taking the first
            // group's length as the length of each group.
            int n = mp == null ? vals.Length : vals.Length * mp.NGroups;
            for (var ai = 0; ai < n; ai++)
            {
                var hti = new HitTestInfo(_chart, new _Point(), ChartElement.None);
                hti.SetSeriesPoint(null, ai);
                if (hti.PointIndex >= 0)
                {
                    var keyword = new Keywords(hti);
                    var content = keyword.Replace(_chart.DataLabel.Content);
                    if (!string.IsNullOrEmpty(content))
                    {
                        var sz = engine.MeasureString(content);
                        if (sz.Width > ret.Width)
                            ret.Width = sz.Width;
                        if (sz.Height > ret.Height)
                            ret.Height = sz.Height;
                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// Returns the angle in degrees from the start to the middle of the selected slice. For
        /// example, values 1,2,1 with index 1 give 360*(1+1)/4 = 180.
        /// </summary>
        protected virtual double GetRotation(int selIdx, double[] vals = null)
        {
            if (vals == null)
                vals = GetValues();
            var dvals = vals.Select(v => Math.Abs(v)).ToArray();
            double sum = GetSum(vals);
            // Invalid values before the selection are left out of sum2. The selected value is used
            // as is, so an invalid selected value would carry NaN into the result.
            double sum2 = dvals.Take(selIdx).Where(val => DataUtils.IsValid(val)).Sum();
            var selVal = dvals[selIdx];
            return 360 * (sum2 + 0.5 * selVal) / sum;
        }

        /// <summary>
        /// Renders the angular sectors of a pie.
        /// </summary>
        /// <param name="engine">The <see cref="IRenderEngine"/> to use.</param>
        /// <param name="values">The values.</param>
        /// <param name="r">The pie external radius.</param>
        /// <param name="irad">The pie external internal radius.</param>
        /// <param name="startAngle">The angle where the sectors start.</param>
        /// <param name="offset">The distance between sectors.</param>
        /// <param name="igr">The index of the pie group inside a multi pie chart, in case igr=0 this is a normal pie renderer.</param>
        protected virtual void RenderPie(IRenderEngine2 engine, double[] values, double r, double irad, double startAngle, double offset, int igr = 0)
        {
            double sum = GetSum(values);
            // A full pie covers 2π radians, and each slice's sweep is its share of that span.
            RenderSectors(engine, values, sum, r, irad, startAngle, 2.0 * Math.PI, offset, igr);
        }

        /// <summary>
        /// Renders the angular sectors of a pie.
        /// </summary>
        /// <param name="engine">The <see cref="IRenderEngine"/> to use.</param>
        /// <param name="values">The values.</param>
        /// <param name="sum">The sum of all pie values.</param>
        /// <param name="r">The pie external radius.</param>
        /// <param name="irad">The pie external internal radius.</param>
        /// <param name="startAngle">The angle where the sectors start.</param>
        /// <param name="endAngle">The angle where the sectors end.</param>
        /// <param name="offset">The distance between sectors.</param>
        /// <param name="igr">The index of the pie group inside a multi pie chart, in case igr=0 this is a normal pie renderer.</param>
        private void RenderSectors(IRenderEngine2 engine, double[] values, double sum, double r, double irad, double startAngle, double endAngle, double offset, int igr = 0)
        {
            // count items
            int nv = values.Length;

            // get the center of the pie
            double x = _center.X;
            double y = _center.Y;

            // get options
            bool reversed = _chart.Reversed;
            double selOffset = _chart.SelectedItemOffset;

            // save selected parameters
            Slice selSlice = null;

            // render elements
            for (int i = 0; i < nv; i++)
            {
                double v = values[i];
                // Invalid values are skipped without taking up any angle. Negative values are
                // drawn by their absolute size.
                if (!DataUtils.IsValid(v))
                    continue;
                v = Math.Abs(v);

                // check if element is selected
                bool isSelected = _chart.SelectionMode == ChartSelectionMode.Point && i == _chart.SelectedIndex;
                var xoffset = x;
                var yoffset = y;

                // apply default outline
                var clr = _chart.GetColor(i);
                engine.SetStroke(clr);
                engine.SetStrokePattern(null);
                engine.SetStrokeThickness(1);

                //apply user-defined default values
                clr = AddTransparency(clr);
                engine.SetFill(clr);

                // apply settings for selected element:

                if (_chart.SelectionMode == ChartSelectionMode.Point && i == _chart.SelectedIndex)
                {
                    // try get the template
                    var style = ((IStyleProvider)_chart).GetStyle("Selected");
                    if (style != null)
                    {
                        // apply settings from style
                        if (style.Fill != null)
                            engine.SetFill(style.Fill);
                        if (style.Stroke != null)
                            engine.SetStroke(style.Stroke);
                        engine.SetStrokeThickness(style.StrokeThickness);
                        if (style.StrokePattern != null)
                            engine.SetStrokePattern(style.StrokePattern);
                    }
                }

                // start sweeping
                var sweep = Math.Abs(v - sum) < 1e-10 ? endAngle : endAngle * v / sum;

                // compute offset if selected
                double off = isSelected ? selOffset * r : offset;
                // The slice is pushed out along its middle angle. Reversed charts sweep clockwise,
                // so the middle lies below the start.
                double angle = reversed ? startAngle - 0.5 * sweep : startAngle + 0.5 * sweep;

                if (off > 0)
                {
                    xoffset += off * Math.Cos(angle);
                    yoffset += off * Math.Sin(angle);
                }
                // A full circle is never moved, because moving it would only shift the whole pie.
                if (sweep >= 2 * Math.PI)
                {
                    xoffset = x;
                    yoffset = y;
                }

                // The selected slice is skipped in this loop and drawn after all the others, so
                // neighbouring slices cannot paint over it.
                if (isSelected)
                {
                    // save details about selected slice and render it separatelly
                    // to ensure it's always on top
                    selSlice = new Slice
                        {
                            SliceIndex = i,
                            CenterX = xoffset,
                            CenterY = yoffset,
                            Radius2 = r,
                            InnerRadius = irad,
                            Angle = startAngle,
                            Sweep = sweep
                        };
                }

                // render segment
                RenderSlice(engine, xoffset, yoffset, angle, i, r, irad, startAngle, sweep, isSelected, igr);

                // update angle
                if (reversed)
                    startAngle -= sweep;
                else
                    startAngle += sweep;
            }

            if (selSlice != null)
            {
                // render selected slice on top
                var color = _chart.GetColor(selSlice.SliceIndex);

                engine.SetFill(color);
                engine.SetStroke(color);

                // try get the template
                var style = ((IStyleProvider)_chart).GetStyle("Selected");
                if (style != null)
                {
                    // apply settings from style
                    if (style.Fill != null)
                        engine.SetFill(style.Fill);
                    if (style.Stroke != null)
                        engine.SetStroke(style.Stroke);
                    engine.SetStrokeThickness(style.StrokeThickness);
                    if (style.StrokePattern != null)
                        engine.SetStrokePattern(style.StrokePattern);
                }

                RenderSelectedSlice(engine, selSlice, igr);
            }
        }

        /// <summary>
        /// Renders a single slice of a data series rendered by the <see cref="PieRenderer"/>.
        /// </summary>
        /// <param name="engine">The <see cref="IRenderEngine" />.</param>
        /// <param name="cx">The x-center coordinate of the slice.</param>
        /// <param name="cy">The y-center coordinate of the slice.</param>
        /// <param name="currentAngle">The start of the slice.</param>
        /// <param name="i">The position of the slice.</param>
        /// <param name="r">The external radius.</param>
        /// <param name="irad">The inner radius.</param>
        /// <param name="angle">The angle of the slice.</param>
        /// <param name="sweep">The size of the slice.</param>
        /// <param name="isSelected">if set to <c>true</c> slice is selected.</param>
        /// <param name="igr">The index of the pie series inside a multi pie chart, in case igr=0 this is a normal pie renderer.</param>
        protected void RenderSlice(IRenderEngine2 engine, double cx, double cy, double currentAngle, int i, double r, double irad, double angle, double sweep, bool isSelected, int igr = 0)
        {
            // Selected slices are drawn only through RenderSelectedSlice, so they are not drawn
            // twice.
            if (isSelected)
                return;

            RenderSliceInner(engine, i, cx, cy, r, irad, angle, sweep, igr);
        }

        /// <summary>
        /// Renders a single slice of a data series rendered by the <see cref="PieRenderer"/>.
        /// </summary>
        /// <param name="engine">The <see cref="IRenderEngine" />.</param>
        /// <param name="selSlice">The slice descriptor.</param>
        /// <param name="igr">The index of the pie series inside a multi pie chart, in case igr=0 this is a normal pie renderer.</param>
        protected void RenderSelectedSlice(IRenderEngine2 engine, Slice selSlice, int igr = 0)
        {
            RenderSliceInner(engine, selSlice.SliceIndex,
                             selSlice.CenterX, selSlice.CenterY,
                             selSlice.Radius2, selSlice.InnerRadius,
                             selSlice.Angle, selSlice.Sweep,
                             igr);
        }

        /// <summary>
        /// Renders a single slice of a data series rendered by the <see cref="PieRenderer"/>.
        /// </summary>
        /// <param name="engine">The <see cref="IRenderEngine" />.</param>
        /// <param name="i">The position of the slice.</param>
        /// <param name="cx">The x-center coordinate of the slice.</param>
        /// <param name="cy">The y-center coordinate of the slice.</param>
        /// <param name="r">The external radius.</param>
        /// <param name="irad">The inner radius.</param>
        /// <param name="angle">The angle of the slice.</param>
        /// <param name="sweep">The size of the slice.</param>
        /// <param name="igr">The index of the pie serie inside a multi pie chart, in case igr=0 this is a normal pie renderer.</param>
        private void RenderSliceInner(IRenderEngine2 engine, int i, double cx, double cy, double r, double irad, double angle, double sweep, int igr = 0)
        {
            // call selected event
            if (!_chart.OnSliceRendering(engine, cx, cy, i, r, irad, angle, sweep))
                return;

            // render
            var pie = new PieSlice { PointIndex = i, CenterX = cx, CenterY = cy, Radius = r, InnerRadius = irad, Angle = angle, Sweep = sweep };
            var animChart = _chart as IAnimatedPieChart;
            if (animChart != null)
            {
                animChart.Transform(pie);
            }

            IHitArea shape = null;
            // In reversed mode the angle is where the slice ends, so the drawing starts at Angle -
            // Sweep and still sweeps forward.
            if (_chart.Reversed)
            {
                // fix angle in reverse direction
                if (irad > 0)
                {
                    // Zero-sweep slices are not drawn and add no hit area.
                    if (sweep != 0)
                    {
                        engine.DrawDonutSegment(pie.CenterX, pie.CenterY,
                                                pie.Radius, pie.InnerRadius,
                                                pie.Angle - pie.Sweep, pie.Sweep);
                        shape = new AnnularSectorArea(new _Point(pie.CenterX, pie.CenterY), pie.Radius, pie.InnerRadius, pie.Angle - pie.Sweep, pie.Sweep);
                    }
                }
                else
                {
                    if (sweep != 0)
                    {
                        engine.DrawPieSegment(pie.CenterX, pie.CenterY,
                                              pie.Radius,
                                              pie.Angle - pie.Sweep, pie.Sweep);
                        shape = new SectorArea(new _Point(pie.CenterX, pie.CenterY), pie.Radius, pie.Angle - pie.Sweep, pie.Sweep);
                    }
                }
            }
            else
            {
                // normal pie rendering
                if (irad > 0)
                {
                    if (sweep != 0)
                    {
                        engine.DrawDonutSegment(pie.CenterX, pie.CenterY,
                                                pie.Radius, pie.InnerRadius,
                                                pie.Angle, pie.Sweep);
                        shape = new AnnularSectorArea(new _Point(pie.CenterX, pie.CenterY), pie.Radius, pie.InnerRadius, pie.Angle, pie.Sweep);
                    }
                }
                else
                {
                    if (sweep != 0)
                    {
                        engine.DrawPieSegment(pie.CenterX, pie.CenterY,
                                              pie.Radius,
                                              pie.Angle, pie.Sweep);
                        shape = new SectorArea(new _Point(pie.CenterX, pie.CenterY), pie.Radius, pie.Angle, pie.Sweep);
                    }
                }
            }

            if (shape != null)
            {
                var multipie = RenderUtils.AsMultiPie(_chart);
                // save template index to shape
                shape.Tag = multipie != null && multipie.NGroups > 1
                    ? i + igr * multipie.GetValues(0).Length
                    : i;
                // save the shape
                _myAreas.Add(shape);
            }

            // call rendered event
            _chart.OnSliceRendered(engine, cx, cy, i, r, irad, angle, sweep);
        }

        /// <summary>
        /// Renders the chart to a specified <see cref="IRenderEngine"/>.
        /// </summary>
        /// <param name="pt">The location of point.</param>
        /// <returns>A <see cref="HitTestInfo"/> object which contains information about the chart area at the specified point.</returns>
        public HitTestInfo HitTest(_Point pt)
        {
            var hti = new HitTestInfo(_chart, pt, ChartElement.None);
            var pointHit = -1;

            if (HeaderRect.Contains(pt.X, pt.Y))
            {
                hti.ChartElement = ChartElement.Header;
            }
            else if (FooterRect.Contains(pt.X, pt.Y))
            {
                hti.ChartElement = ChartElement.Footer;
            }
            else if (LegendRect.Contains(pt.X, pt.Y))
            {
                hti.ChartElement = ChartElement.Legend;
                pointHit = _chart.Legend.HitTest(pt.X, pt.Y);
                if (pointHit >= 0)
                {
                    hti.SetSeriesPoint(null, pointHit);
                }
            }
            else if (_plotRect.Contains(pt.X, pt.Y) || _radius <= 1)
            {
                // find best area by hit or by distance
                var count = _myAreas.Count;
                double bestDistance = double.NaN;
                IHitArea bestArea = null;
                for (var i = 0; i < count; i++)
                {
                    var pt2 = pt;
                    var ha = _myAreas[i];
                    if (ha.Contains(pt2))
                    {
                        // A direct hit wins right away. Otherwise the slice nearest to the point,
                        // among those that report a distance, is chosen.
                        hti.SetSeriesPoint(null, (int)ha.Tag);
                        hti.Distance = 0;
                        break;
                    }

                    var dist = ha.Distance(pt2);
                    if (!double.IsNaN(dist))
                    {
                        if (double.IsNaN(bestDistance) || dist < bestDistance)
                        {
                            bestDistance = dist;
                            bestArea = ha;
                        }
                    }
                }

                // hit on area, no hit inside area, find best distance
                if (hti.Distance != 0 && bestArea != null)
                {
                    hti.SetSeriesPoint(null, (int)bestArea.Tag);
                    hti.Distance = bestDistance;
                }

                hti.ChartElement = ChartElement.ChartArea;
            }
            return hti;
        }
        #endregion

        #region internal
        /// <summary>
        /// Applies the default transparency to the specified fill unless a custom palette is used.
        /// </summary>
        /// <param name="fill"></param>
        /// <returns></returns>
        protected object AddTransparency(object fill)
        {
            var metrics = _chart as IMetricProvider;
            // A CustomPalette metric of 1 keeps the user's colours unchanged. Every other case
            // draws the fill at 70% opacity.
            if (metrics != null && metrics.GetMetric("CustomPalette") == 1)
                return fill;

            // default
            return RenderUtils.SetOpacity(fill, 0.7);
        }
        #endregion

        /// <summary>
        /// Internally used to keep an information about render slice.
        /// </summary>
        protected class Slice
        {
            public int SliceIndex;
            public double CenterX;
            public double CenterY;
            public double Radius2;
            public double InnerRadius;
            public double Angle;
            public double Sweep;
        }
    }

    /// <summary>
    /// Keeps pie segment properties.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class PieSlice
    {
        /// <summary>
        /// Gets or sets the point index.
        /// </summary>
        /// <value>
        /// The point index.
        /// </value>
        public int PointIndex { get; set; }
        /// <summary>
        /// Gets or sets the X center coordinate.
        /// </summary>
        /// <value>
        /// The X center coordinate.
        /// </value>
        public double CenterX { get; set; }
        /// <summary>
        /// Gets or sets the Y center coordinate.
        /// </summary>
        /// <value>
        /// The Y center coordinate.
        /// </value>
        public double CenterY { get; set; }
        /// <summary>
        /// Gets or sets the radius.
        /// </summary>
        /// <value>
        /// The radius.
        /// </value>
        public double Radius { get; set; }
        /// <summary>
        /// Gets or sets the inner radius.
        /// </summary>
        /// <value>
        /// The inner radius.
        /// </value>
        public double InnerRadius { get; set; }
        /// <summary>
        /// Gets or sets the angle.
        /// </summary>
        /// <value>
        /// The angle.
        /// </value>
        public double Angle { get; set; }
        /// <summary>
        /// Gets or sets the pie segment sweep.
        /// </summary>
        /// <value>
        /// The pie segment sweep.
        /// </value>
        public double Sweep { get; set; }
    }
}
