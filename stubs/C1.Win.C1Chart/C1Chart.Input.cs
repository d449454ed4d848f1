// Stand-in for ComponentOne C1Chart (outside library, not served by any registry): mouse handling
// of the 2D chart: tooltips over points, highlighting, clickable point styles, axis scroll bars,
// and the zoom / translate / scale interaction. Written from the program's calls.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
    public partial class C1Chart
    {
        private int _hoverGroup = -1, _hoverSeries = -1, _hoverPoint = -1;
        private Rectangle _rubberBand;
        private Point _dragStart;
        private Action _dragAction;
        private AxisBand _dragScroll;
        private double _dragScrollMin;
        private double _dragXMin, _dragXMax, _dragYMin, _dragYMax, _dragY2Min, _dragY2Max;

        /// <summary>The point nearest a pixel within a few pixels (or the bar under it) over all
        /// groups.</summary>
        private bool PointAt(int x, int y, out int group, out int series, out int point)
        {
            group = series = point = -1;
            if (!PlotRectangle.Contains(x, y)) return false;
            int bestD = int.MaxValue;
            for (int gi = 0; gi < ChartGroups.Count; gi++)
            {
                var grp = ChartGroups[gi];
                if (!grp.Visible || grp.ChartData.SeriesList.Count == 0) continue;
                int s = -1, p = -1, d = 0;
                if (!grp.CoordToDataIndex(x, y, CoordinateFocusEnum.XandYCoord, ref s, ref p, ref d)) continue;
                int limit = grp.IsBarLike ? 0 : 5;
                if (d <= limit && d < bestD)
                {
                    bestD = d;
                    group = gi;
                    series = s;
                    point = p;
                }
            }
            return group >= 0;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_dragScroll != null)
            {
                DragScrollBar(e.Location);
                return;
            }
            if (_dragAction != null)
            {
                DragInteraction(e.Location);
                return;
            }
            int g, s, p;
            bool hit = PointAt(e.X, e.Y, out g, out s, out p);
            if (g != _hoverGroup || s != _hoverSeries || p != _hoverPoint)
            {
                bool hadHighlight = _hoverGroup >= 0 && ChartGroups[_hoverGroup].ChartData.HighLight.Enabled;
                _hoverGroup = g;
                _hoverSeries = s;
                _hoverPoint = p;
                if (hadHighlight || (hit && ChartGroups[g].ChartData.HighLight.Enabled)) Invalidate();
                UpdateTooltip(hit);
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            if (_hoverGroup >= 0)
            {
                bool hadHighlight = ChartGroups[_hoverGroup].ChartData.HighLight.Enabled;
                _hoverGroup = _hoverSeries = _hoverPoint = -1;
                if (hadHighlight) Invalidate();
            }
            _tip.Hide(this);
        }

        private void UpdateTooltip(bool hit)
        {
            if (!ToolTip.Enabled || !hit)
            {
                if (ToolTip.Enabled) _tip.SetToolTip(this, null);
                return;
            }
            var grp = ChartGroups[_hoverGroup];
            var ser = grp.ChartData.SeriesList[_hoverSeries];
            string text;
            if (grp.ChartType == Chart2DTypeEnum.Gantt)
                text = ser.Label + ": " + ChartArea.AxisY.Format(ser.Y.GetDouble(_hoverPoint)) + " - " + ChartArea.AxisY.Format(ser.Y1.GetDouble(_hoverPoint));
            else
                text = ser.Label + ": " + ChartArea.AxisX.Format(grp.XValue(_hoverSeries, _hoverPoint)) + ", " + grp.YAxis.Format(ser.Y.GetDouble(_hoverPoint));
            var args = new ShowTooltipEventArgs(_hoverGroup, _hoverSeries, _hoverPoint, text);
            ShowTooltip?.Invoke(this, args);
            _tip.InitialDelay = ToolTip.InitialDelay;
            _tip.AutoPopDelay = ToolTip.AutoPopDelay;
            _tip.SetToolTip(this, string.IsNullOrEmpty(args.TooltipText) ? null : args.TooltipText);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (CanFocus) Focus();
            base.OnMouseDown(e);
            var l = GetLayout();
            foreach (var band in l.Axes)
            {
                if (band.ScrollBar.IsEmpty || !band.ScrollBar.Contains(e.Location) || e.Button != MouseButtons.Left) continue;
                var thumb = ThumbRectangle(band);
                if (!thumb.Contains(e.Location))
                {
                    // A click beside the thumb pages the window towards the click.
                    var sb = band.Axis.ScrollBar;
                    double w = band.Axis.Max - band.Axis.Min;
                    bool towardsMin = band.Vertical ? (e.Y > thumb.Bottom) != band.Axis.Reversed : (e.X < thumb.Left) != band.Axis.Reversed;
                    sb.ScrollTo(band.Axis.Min + (towardsMin ? -w : w));
                    RaiseAxisScroll(band.Axis);
                    return;
                }
                _dragScroll = band;
                _dragStart = e.Location;
                _dragScrollMin = band.Axis.Min;
                Capture = true;
                return;
            }
            if (!Interaction.Enabled || !PlotRectangle.Contains(e.Location)) return;
            foreach (Action act in Interaction.Actions)
            {
                // This stub never starts the Rotate action, so a mouse binding for it does
                // nothing; in C1Chart, Rotate turns the view of charts drawn with a 3D effect.
                if (act.Name == "Rotate" || !act.Matches(e.Button, ModifierKeys)) continue;
                _dragAction = act;
                _dragStart = e.Location;
                _dragXMin = ChartArea.AxisX.Min; _dragXMax = ChartArea.AxisX.Max;
                _dragYMin = ChartArea.AxisY.Min; _dragYMax = ChartArea.AxisY.Max;
                _dragY2Min = ChartArea.AxisY2.Min; _dragY2Max = ChartArea.AxisY2.Max;
                Capture = true;
                break;
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (_dragScroll != null)
            {
                _dragScroll = null;
                Capture = false;
                return;
            }
            if (_dragAction != null)
            {
                var act = _dragAction;
                _dragAction = null;
                Capture = false;
                if (act.Name == "Zoom" && _rubberBand.Width > 3 && _rubberBand.Height > 3)
                {
                    var r = _rubberBand;
                    _rubberBand = Rectangle.Empty;
                    var a = PixelToData(r.Left, r.Bottom, ChartArea.AxisY);
                    var b = PixelToData(r.Right, r.Top, ChartArea.AxisY);
                    var a2 = PixelToData(r.Left, r.Bottom, ChartArea.AxisY2);
                    var b2 = PixelToData(r.Right, r.Top, ChartArea.AxisY2);
                    ApplyTransform(act.Axis, Math.Min(a.X, b.X), Math.Max(a.X, b.X), Math.Min(a.Y, b.Y), Math.Max(a.Y, b.Y), Math.Min(a2.Y, b2.Y), Math.Max(a2.Y, b2.Y));
                }
                _rubberBand = Rectangle.Empty;
                Invalidate();
                return;
            }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (e.Button != MouseButtons.Left) return;
            int g, s, p;
            bool hit = PointAt(e.X, e.Y, out g, out s, out p);
            bool any = false;
            foreach (ChartGroup grp in ChartGroups)
                foreach (PointStyle ps in grp.ChartData.PointStylesList)
                    if ((ps.Selection & PointStyleSelectionEnum.Click) != 0)
                    {
                        ps.OnClick(hit && grp.Index == g ? s : -1, p);
                        any = true;
                    }
            if (any) Invalidate();
        }

        private void DragScrollBar(Point at)
        {
            var band = _dragScroll;
            var sb = band.Axis.ScrollBar;
            double range = sb.Max - sb.Min;
            var r = band.ScrollBar;
            double frac = band.Vertical ? -(double)(at.Y - _dragStart.Y) / Math.Max(1, r.Height) : (double)(at.X - _dragStart.X) / Math.Max(1, r.Width);
            if (band.Axis.Reversed) frac = -frac;
            sb.ScrollTo(_dragScrollMin + frac * range);
            RaiseAxisScroll(band.Axis);
        }

        internal void RaiseAxisScroll(Axis axis)
        {
            AxisScroll?.Invoke(this, new AxisScrollEventArgs(axis.Id, axis.Min, axis.Max));
            Scroll?.Invoke(this, new ScrollEventArgs(ScrollEventType.ThumbPosition, (int)Math.Round(axis.ScrollBar.Value),
                axis.Id == AxisIdEnum.X ? ScrollOrientation.HorizontalScroll : ScrollOrientation.VerticalScroll));
        }

        private void DragInteraction(Point at)
        {
            var act = _dragAction;
            if (act.Name == "Zoom")
            {
                var plot = PlotRectangle;
                int x0 = Math.Max(plot.Left, Math.Min(_dragStart.X, at.X)), x1 = Math.Min(plot.Right, Math.Max(_dragStart.X, at.X));
                int y0 = Math.Max(plot.Top, Math.Min(_dragStart.Y, at.Y)), y1 = Math.Min(plot.Bottom, Math.Max(_dragStart.Y, at.Y));
                bool hAxis = ChartArea.Inverted ? (act.Axis & AxisFlagEnum.AxisY) != 0 : (act.Axis & AxisFlagEnum.AxisX) != 0;
                bool vAxis = ChartArea.Inverted ? (act.Axis & AxisFlagEnum.AxisX) != 0 : (act.Axis & AxisFlagEnum.AxisY) != 0;
                if (!hAxis) { x0 = plot.Left; x1 = plot.Right; }
                if (!vAxis) { y0 = plot.Top; y1 = plot.Bottom; }
                _rubberBand = Rectangle.FromLTRB(x0, y0, x1, y1);
                Invalidate();
                return;
            }
            var plotR = PlotRectangle;
            double dxFrac = (double)(at.X - _dragStart.X) / Math.Max(1, plotR.Width);
            double dyFrac = (double)(at.Y - _dragStart.Y) / Math.Max(1, plotR.Height);
            // Fractions of the X and Y axis lengths the mouse moved (in the axes' directions).
            double fx = ChartArea.Inverted ? -dyFrac : dxFrac, fy = ChartArea.Inverted ? dxFrac : -dyFrac;
            if (ChartArea.AxisX.Reversed) fx = -fx;
            if (ChartArea.AxisY.Reversed) fy = -fy;
            double xMin = _dragXMin, xMax = _dragXMax, yMin = _dragYMin, yMax = _dragYMax, y2Min = _dragY2Min, y2Max = _dragY2Max;
            if (act.Name == "Translate")
            {
                double wx = xMax - xMin, wy = yMax - yMin, wy2 = y2Max - y2Min;
                xMin -= fx * wx; xMax -= fx * wx;
                yMin -= fy * wy; yMax -= fy * wy;
                y2Min -= fy * wy2; y2Max -= fy * wy2;
            }
            else if (act.Name == "Scale")
            {
                // Dragging up (or right) shrinks the shown range around its centre.
                double k = Math.Exp(-(fx + fy) * 2);
                Scale(ref xMin, ref xMax, k);
                Scale(ref yMin, ref yMax, k);
                Scale(ref y2Min, ref y2Max, k);
            }
            ApplyTransform(act.Axis, xMin, xMax, yMin, yMax, y2Min, y2Max);
        }

        private static void Scale(ref double min, ref double max, double k)
        {
            double c = (min + max) / 2, h = (max - min) / 2 * k;
            min = c - h;
            max = c + h;
        }

        /// <summary>Sets new axis ranges from interaction, after the Transform handlers have
        /// seen (and possibly changed or cancelled) them.</summary>
        private void ApplyTransform(AxisFlagEnum axes, double xMin, double xMax, double yMin, double yMax, double y2Min, double y2Max)
        {
            var args = new TransformEventArgs(xMin, xMax, yMin, yMax, y2Min, y2Max);
            if ((axes & AxisFlagEnum.AxisX) == 0) { args.MinX = ChartArea.AxisX.Min; args.MaxX = ChartArea.AxisX.Max; }
            if ((axes & AxisFlagEnum.AxisY) == 0)
            {
                args.MinY = ChartArea.AxisY.Min; args.MaxY = ChartArea.AxisY.Max;
                args.MinY2 = ChartArea.AxisY2.Min; args.MaxY2 = ChartArea.AxisY2.Max;
            }
            Transform?.Invoke(this, args);
            if (args.Cancel) return;
            BeginUpdate();
            try
            {
                if ((axes & AxisFlagEnum.AxisX) != 0 && args.MaxX > args.MinX) ChartArea.AxisX.SetWindow(args.MinX, args.MaxX);
                if ((axes & AxisFlagEnum.AxisY) != 0)
                {
                    if (args.MaxY > args.MinY) ChartArea.AxisY.SetWindow(args.MinY, args.MaxY);
                    if (args.MaxY2 > args.MinY2 && ChartGroups.Group1.ChartData.SeriesList.Count > 0) ChartArea.AxisY2.SetWindow(args.MinY2, args.MaxY2);
                }
            }
            finally
            {
                EndUpdate();
            }
        }
    }
}
