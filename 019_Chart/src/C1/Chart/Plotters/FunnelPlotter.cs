/*
 * Draws the first series of a chart as a funnel, either as stacked rectangles whose widths follow
 * the values or as a cone that narrows into a neck. In the cone, each item's slice area is its
 * share of the total. PlotSeries reads the neck size and funnel type from chart options, colors
 * each slice through SetStyleFill and adds a BarArea per drawn item for hit testing. In the cone
 * layout, the current top width, left edge and top Y carry from one item to the next. GetChangedX
 * turns a slice area into a drop height, and GetDownAreaShould gives the area of a given drop.
 */
namespace C1.Chart.Plotters
{
    using System;
    using C1.Chart;
    using System.Linq;

    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class FunnelPlotter : ColumnPlotter
    {
        public FunnelPlotter(IChart chart, DataInfo dataInfo)
            : base(chart, dataInfo)
        {
        }

        /// <summary>
        /// Uses DataInfo's data extent directly and ignores plotRect; x and y trade places when the
        /// chart is rotated.
        /// </summary>
        public override _Rect AdjustLimits(_Rect plotRect)
        {
            DataInfo inf = this.DataInfo;
            double xmin = inf.getMinX(),
                ymin = inf.getMinY(),
                xmax = inf.getMaxX(),
                ymax = inf.getMaxY();

            if (!this.Chart.IsRotated())
            {
                return (new _Rect(xmin, ymin, xmax - xmin, ymax - ymin));
            }

            return (new _Rect(ymin, xmin, ymax - ymin, xmax - xmin));
        }

        public override void PlotSeries(IRenderEngine engine, ISeries series)
        {
            int currentIndex = this.Chart.Series.IndexOf(series);
            // Only the series at index 0 is drawn; every later series returns here.
            if (currentIndex > 0)
                return;

            this.Chart.GetOption("Neck");

            double[] heights = series.GetValues(0);
            double[] xVals = series.GetValues(1);

            _Rect plt = this.Chart.GetPlotRect();
            double neckwidth = this.GetOption<double>("FunnelNeckWidth");
            // Neck width and height are fractions of the plot size, clamped to 0..1.
            neckwidth = Math.Max(Math.Min(1, neckwidth), 0);

            double neckheight = this.GetOption<double>("FunnelNeckHeight");
            neckheight = Math.Max(Math.Min(1, neckheight), 0);

            FunnelChartType type = (FunnelChartType)this.Chart.GetOption("FunnelType");

            //neck value defined by user
            double neck;
            double tmpneck = neckwidth * plt.Width;
            // The neck pixel width is never 0, because slice heights in the neck are area divided
            // by neck.
            neck = tmpneck != 0 ? tmpneck : 1;

            bool Reversed = this.Chart.AxisY.Reversed;

            double centerX = plt.Left;
            double startY = plt.Top;
            double fWidth = plt.Width;
            double fHeight = plt.Height;

            double centerY = 0;
            double upSizeY = 0;

            double sum = 0;
            double height = 0;

            double currentPixelWidth;
            double currentPixelHeight;
            double changeValue, udSpace;

            double changeX_up;

            if (heights == null)
                return;

            int len = heights.Length;
            // Only indexes present in both the values and the X array are used.
            if (xVals != null) len = Math.Min(len, xVals.Length);

            for (int i = 0; i < len; i++)
            {
                // Invalid values count as 0 in the total, so they take no share of the area.
                sum += DataUtils.IsValid(heights[i]) ? heights[i] : 0;
            }

            // The selected index only applies when this series is the selected one; otherwise -1
            // matches no item.
            int selectedIndex = this.Chart.SelectedSeries == series ? this.Chart.SelectedIndex : -1;

            var _selSymStyle = this.GetSelectedSymStyle(series);
            var _altStyle = ((IStyleProvider)series).GetStyle("AltStyle");
            var _symStyle = this.GetStyle(series);
            
            if (type == FunnelChartType.Rectangle)
            {
                centerY = startY;

                // Every item gets an equal band height of plot height / len. Invalid items are not
                // drawn and do not advance centerY, so the later bands move up.
                height = fHeight / len;
                upSizeY = fWidth;

                double? avg = null;
                for (int i = 0; i < len; i++)
                {
                    // With a reversed Y axis the items are visited from last to first, while the
                    // bands are still stacked from the top down.
                    int ii = Reversed ? len - i - 1 : i;
                    double x = xVals != null ? xVals[ii] : ii;
                    double value = heights[ii];

                    SetStyleFill(engine, _symStyle, _selSymStyle, _altStyle, value, ii, selectedIndex);

                    if (DataUtils.IsValid(x) && DataUtils.IsValid(value))
                    {
                        if (!avg.HasValue)
                            avg = fWidth / heights.Max();

                        currentPixelWidth = avg.Value * value;
                        // Moves the left edge by half the width lost since the previous band, so
                        // each band is centered under the one above. For 300 then 150, the second
                        // band moves right by 75.
                        centerX += (upSizeY - currentPixelWidth) / 2;

                        engine.DrawRect(
                            centerX, centerY,
                            currentPixelWidth, height);

                        IHitArea area = new BarArea(
                            new _Point(centerX, centerY), currentPixelWidth, height, currentPixelWidth, height, false);

                        centerY += height;
                        upSizeY = currentPixelWidth;

                        area.Tag = new DataPoint(currentIndex, ii, x, value);
                        this.HitTester.Add(area, currentIndex);
                    }
                }
            }
            else
            {
                // Despite its name, currentPixelHeight is the current top width of the funnel, and
                // upSizeY is that top edge's left X.
                currentPixelHeight = fWidth;
                upSizeY = plt.Left;

                //down half
                centerX = plt.Left + plt.Width * (1 - neckwidth) / 2;
                // centerX and centerY are the left edge and top of the neck; the neck fills the
                // bottom neckheight fraction of the plot.
                centerY = plt.Top + plt.Height * (1 - neckheight);

                //reflect agnle
                changeValue = ((1 - neckwidth) * plt.Width) / (2 * plt.Height * (1 - neckheight));

                // A neck height of 1, or a zero plot height, leaves no cone, so drawing starts at
                // the neck top with the neck width.
                if (Double.IsNaN(changeValue) || double.IsInfinity(changeValue))
                {
                    currentPixelHeight = neck;
                    upSizeY = centerX;
                    startY = centerY;
                }

                // The total funnel area: a neck-wide column over the full height, plus the two
                // side triangles of the cone. In the example above this is 30000 + 36000 = 66000
                // px².
                double pixelArea = plt.Width * neckwidth * plt.Height + ((plt.Width * (1 - neckwidth)) / 2) * plt.Height * (1 - neckheight);

                for (int i = 0; i < len; i++)
                {
                    double x = xVals != null ? xVals[i] : i;
                    double value = heights[i];
                    double[] xs = null;
                    double[] ys = null;

                    SetStyleFill(engine, _symStyle, _selSymStyle, _altStyle, value, i, selectedIndex);

                    if (DataUtils.IsValid(x) && DataUtils.IsValid(value))
                    {
                        IHitArea area;
                        // Each slice area is proportional to the item's share of the sum.
                        double heightOfThisValuePart = pixelArea * value / sum; //which height to draw

                        //not above neck
                        if (currentPixelHeight > neck)
                        {
                            // The drop at which a trapezoid with this top width and inset rate
                            // holds the slice area.
                            changeX_up = GetChangedX(currentPixelHeight, heightOfThisValuePart, changeValue);

                            //if not beyond the neck top
                            if ((startY + changeX_up) < centerY)
                            {
                                udSpace = changeValue * changeX_up;

                                xs = new[]
                                {
                                    upSizeY, 
                                    upSizeY + udSpace, 
                                    upSizeY + currentPixelHeight - udSpace, 
                                    upSizeY + currentPixelHeight
                                };

                                double Y = startY;
                                // With a reversed axis, Y is mirrored about the plot and the shape
                                // is drawn upward from the bottom.
                                if (Reversed)
                                    Y = (double)(plt.Bottom - startY + plt.Top);

                                ys = Reversed ?
                                    new[] { Y, Y - changeX_up, Y - changeX_up, Y } :
                                    new[] { startY, startY + changeX_up, startY + changeX_up, startY };

                                area = new BarArea(
                                    new _Point(
                                        upSizeY,
                                        Reversed ? (Y - changeX_up) : startY),
                                    currentPixelHeight,
                                    changeX_up,
                                    currentPixelHeight - udSpace * 2,
                                    0,
                                    Reversed);

                                currentPixelHeight = currentPixelHeight - 2 * udSpace;
                                upSizeY = upSizeY + udSpace;
                                startY = startY + changeX_up;
                            }
                            else
                            {
                                // The slice crosses the neck top. The cone part down to the neck
                                // is drawn first, and the rest of the area becomes a neck-wide
                                // rectangle of height rest / neck, giving a six-point outline.
                                changeX_up = centerY - startY;
                                udSpace = changeValue * changeX_up;
                                heightOfThisValuePart -= GetDownAreaShould(currentPixelHeight, changeValue, changeX_up);

                                double newPixelHeight = heightOfThisValuePart / neck;

                                double Y = startY;
                                if (Reversed)
                                    Y = (double)(plt.Bottom - startY + plt.Top);

                                xs = new[] 
                                    { 
                                        upSizeY, 
                                        upSizeY + udSpace, 
                                        upSizeY + udSpace, 
                                        upSizeY + udSpace + neck,
                                        upSizeY + udSpace + neck, 
                                        upSizeY + currentPixelHeight 
                                    };
                                ys = Reversed
                                    ? new[] 
                                    { 
                                        Y, 
                                        Y - changeX_up, 
                                        Y - changeX_up - newPixelHeight, 
                                        Y - changeX_up - newPixelHeight,
                                        Y - changeX_up, 
                                        Y 
                                    }
                                    : new[] 
                                    { 
                                        startY, 
                                        startY + changeX_up, 
                                        startY + changeX_up + newPixelHeight, 
                                        startY + changeX_up + newPixelHeight,
                                        startY + changeX_up, 
                                        startY };

                                area = new BarArea(new _Point(upSizeY,
                                    (Reversed ? (Y - changeX_up - newPixelHeight) : startY)),
                                    currentPixelHeight, changeX_up + newPixelHeight, neck, newPixelHeight, false);

                                // From here on the slices are neck-wide rectangles.
                                currentPixelHeight = neck;
                                upSizeY = upSizeY + udSpace;
                                startY = startY + changeX_up + newPixelHeight;
                            }

                            engine.DrawPolygon(xs, ys);
                        }
                        else
                        {
                            // In the neck each slice is a rectangle whose height is its area
                            // divided by the neck width.
                            double newPixelHeight = heightOfThisValuePart / neck;

                            double Y = startY;
                            // When reversed, the rectangle's top is mirrored and shifted up by its
                            // own height.
                            if (Reversed)
                                Y = (double)(plt.Bottom - startY + plt.Top - newPixelHeight);

                            engine.DrawRect(upSizeY, Y, currentPixelHeight, newPixelHeight);
                            area = new BarArea(
                                new _Point(
                                    upSizeY, 
                                    Y), 
                                neck, 
                                newPixelHeight,
                                neck,
                                newPixelHeight,
                                false);

                            startY += newPixelHeight;
                        }

                        area.Tag = new DataPoint(currentIndex, i, x, value);
                        this.HitTester.Add(area, currentIndex);
                    }
                }
            }
        }

        /// <summary>
        /// Area of a trapezoid with top width upHeight, drop changeHeight and inset reflectAngle
        /// per pixel per side, that is a*h - c*h². Example: 400, 0.625 and 240 give 36000 + 24000 =
        /// 60000.
        /// </summary>
        private double GetDownAreaShould(double upHeight, double reflectAngle, double changeHeight)
        {
            double pixW = reflectAngle * changeHeight;
            return pixW * changeHeight + (upHeight - 2 * pixW) * changeHeight;
        }

        /// <summary>
        /// Solves c*h² - a*h + A = 0 for the smaller root, the drop h whose trapezoid has area A.
        /// Example: a 400, c 0.625 and A 30000 give 320 - sqrt(54400) ≈ 86.8. A negative
        /// discriminant is clamped to 0, which gives the cone's apex drop a / (2c).
        /// </summary>
        private double GetChangedX(double upHeight, double area, double reflectAngle)
        {
            double tmp = Math.Pow(upHeight / 2 / reflectAngle, 2) - area / reflectAngle;
            return upHeight / 2 / reflectAngle - Math.Sqrt(tmp >= 0 ? tmp : 0);
        }

        private void SetStyleFill(
            IRenderEngine engine, 
            _Style symbolStyle,
            _Style selStyle, 
            _Style altStyle, 
            double itemVal, 
            int index,
            int selIndex)
        {
            // Default stroke and fill come from the symbol style, or else from the palette color
            // of the item's index, so each slice has its own color.
            object edCol = symbolStyle != null && symbolStyle.Stroke != null ? symbolStyle.Stroke : this.Chart.GetColor(index);
            object fiCol = symbolStyle != null && symbolStyle.Fill != null ? symbolStyle.Fill : this.Chart.GetColor(index);
            engine.SetStroke(edCol);
            engine.SetFill(fiCol);
            engine.SetStrokeThickness(symbolStyle.StrokeThickness);
            engine.SetStrokePattern(symbolStyle.StrokePattern);

            // The selected style applies only to the selected item. The alt style is used for
            // negative values that are not selected, so selection takes precedence.
            var selStyleX = selStyle != null && index == selIndex ? selStyle : null;

            if (itemVal < 0 && selStyleX == null && altStyle != null)
                selStyleX = altStyle;

            if (selStyleX != null)
            {
                // Stroke and fill are overridden only when the chosen style sets them, while the
                // pattern and thickness are always taken from it.
                if (selStyleX.Stroke != null)
                    engine.SetStroke(selStyleX.Stroke);
                if (selStyleX.Fill != null)
                    engine.SetFill(selStyleX.Fill);

                engine.SetStrokePattern(selStyleX.StrokePattern);
                engine.SetStrokeThickness(selStyleX.StrokeThickness);
            }
        }
    }
}
