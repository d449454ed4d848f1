/*
 * Draws each box-whisker series as one box per x position, with boxes of several series placed
 * side by side inside a group slot. AdjustLimits runs first: it counts the box-whisker series into
 * _noOfSeries and widens the data range by half an x step on each side. PlotSeries then uses that
 * count to split the group width into equal slots, one per series. For each BoxData it converts
 * the quartiles, extremes, mean and median to pixels, registers hit-test areas and passes the
 * geometry to DrawBox. The horizontal and rotated layouts mirror each other with the axes swapped,
 * and Clear resets the series count.
 */
namespace C1.Chart.Plotters
{
    using System.Collections.Generic;
    using System;
    using System.ComponentModel;
    using System.Linq;

    /// <summary>
    /// Describes the <see cref="IChart"/> rendering the <see cref="ISeries"/> as box and whisker shapes.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class BoxWhiskerPlotter : BasePlotter
    {
        /// <summary>
        /// Used both as the size of outlier and inner-point ellipses and as the padding added above
        /// and below the value range in AdjustLimits.
        /// </summary>
        private const double OutlierMarkerSize = 3;
        /// <summary>
        /// Half-length of each arm of the X drawn at the mean, in the same units as the coordinates
        /// passed to DrawBox.
        /// </summary>
        private const double MeanMarkOffset = 4;
        /// <summary>
        /// Number of box-whisker series counted in AdjustLimits. PlotSeries divides the group width
        /// by it to get each series' slot, so the count must be set before plotting. Only Clear
        /// resets it.
        /// </summary>
        private int _noOfSeries = 0;
        /// <summary>
        /// Value read by PlotSeries and clamped into the range of an axis before it is used.
        /// </summary>
        private double _pos;

        public BoxWhiskerPlotter(IChart chart, DataInfo dataInfo)
            : base(chart, dataInfo)
        {

        }

        /// <summary>
        /// Returns data-space limits, or plotRect unchanged when no series implements IBoxWhisker.
        /// The x range is widened by half of deltaX on each side so the outer boxes fit: x values
        /// 1..5 with deltaX 1 give left 0.5 and width 5, so the range spans 0.5..5.5.
        /// </summary>
        public override _Rect AdjustLimits(_Rect plotRect)
        {
            IChart chart = Chart;
            DataInfo dataInfo = DataInfo;
            double minX = dataInfo.getMinX();
            double minY = dataInfo.getMinY();
            double maxX = dataInfo.getMaxX();
            double maxY = dataInfo.getMaxY();
            double deltaX;

            // Each call adds to the running total, and Clear sets it back to zero.
            for (int i = 0; i < chart.Series.Count; i++)
            {
                ISeries series = chart.Series[i];
                if (series is IBoxWhisker)
                {
                    _noOfSeries++;
                }
            }

            if (_noOfSeries == 0)
            {
                return plotRect;
            }

            deltaX = dataInfo.getDeltaX();

            // A zero or negative step, such as with a single x value, falls back to 1 so the
            // padding is never zero.
            if (deltaX <= 0.0)
            {
                deltaX = 1;
            }

            // The outlier padding is added to the value range in data units.
            maxY = maxY + OutlierMarkerSize;
            minY = minY - OutlierMarkerSize;

            // Rotated charts put the x values on the vertical axis, so the X and Y ranges trade
            // places in the rect.
            if (chart.IsRotated())
            {
                return new _Rect(minY, minX - 0.5 * deltaX, maxY - minY, maxX - minX + deltaX);
            }
            else
            {
                return new _Rect(minX - 0.5 * deltaX, minY, maxX - minX + deltaX, maxY - minY);
            }
        }

        /// <summary>
        /// Draws one box from pixel geometry. The mean parameter holds the box center along the x
        /// axis, where the whiskers and markers sit. meanY holds the pixel position of the mean
        /// value, and min, median and max are pixel positions on the value axis. A null style keeps
        /// the fill, stroke and thickness that PlotSeries already set on the engine. The outlier
        /// and inner-point lists are read only when the matching series flag is on, and PlotSeries
        /// builds them only in that case.
        /// </summary>
        private void DrawBox(
            IRenderEngine engine,
            IBoxWhisker series,
            int i,
            _Rect boxSize,
            _Style style,
            double mean,
            double min,
            double median,
            double max,
            double meanY,
            List<double> outliers,
            List<double> innerPoints)
        {
            if (style != null)
            {
                engine.SetStroke(style.Stroke);
                engine.SetFill(style.Fill);
                engine.SetStrokeThickness(style.StrokeThickness);
            }

            engine.DrawRect(boxSize.Left, boxSize.Top, boxSize.Width, boxSize.Height);

            if (!Chart.IsRotated())
            {
                // Whisker caps are centered on the box, with whiskerWidth trimmed from each side.
                // For a 40-pixel box the center is 20 from the left, so whiskerWidth is 15 and the
                // cap is 10 pixels wide.
                var whiskerWidth = Math.Abs(mean - boxSize.Left) * 3f / 4f;
                engine.DrawLine(boxSize.Left, median, boxSize.Right, median);

                // Lower whisker and Upper whisker
                if (min >= boxSize.Bottom)
                {
                    // A lower whisker is drawn only when min lies at or beyond the bottom edge of
                    // the box in pixels. The upper one is drawn only when max lies before the top
                    // edge. An extreme that falls inside the box gets no stem and no cap.
                    engine.DrawLine(boxSize.Left + whiskerWidth, min, boxSize.Right - whiskerWidth, min);
                    engine.DrawLine(mean, min, mean, boxSize.Bottom);
                }

                if (max < boxSize.Top)
                {
                    engine.DrawLine(boxSize.Left + whiskerWidth, max, boxSize.Right - whiskerWidth, max);
                    engine.DrawLine(mean, max, mean, boxSize.Top);
                }

                if (series.ShowMeanMarks)
                {
                    // The two diagonals form an X with half-size MeanMarkOffset, centered on the
                    // box center and the pixel position of the mean.
                    engine.DrawLine(mean - MeanMarkOffset, meanY - MeanMarkOffset, mean + MeanMarkOffset, meanY + MeanMarkOffset);
                    engine.DrawLine(mean - MeanMarkOffset, meanY + MeanMarkOffset, mean + MeanMarkOffset, meanY - MeanMarkOffset);
                }

                if (series.ShowOutliers)
                {
                    foreach (var value in outliers)
                    {
                        // Outlier and inner-point markers use the same ellipse size and sit on the
                        // box's center line.
                        engine.DrawEllipse(mean, value, OutlierMarkerSize, OutlierMarkerSize);
                    }
                }

                if (series.ShowInnerPoints)
                {
                    foreach (var value in innerPoints)
                    {
                        engine.DrawEllipse(mean, value, OutlierMarkerSize, OutlierMarkerSize);
                    }
                }
            }
            else
            {
                // Rotated layout: the box spans left to right along the value axis, the whiskers
                // run horizontally, and the caps are trimmed from top and bottom by the same
                // three-quarter rule.
                var whiskerWidth = Math.Abs(mean - boxSize.Top) * 3f / 4f;
                engine.DrawLine(median, boxSize.Top, median, boxSize.Bottom);
                
                // Lower whisker and Upper whisker
                if (min <= boxSize.Left)
                {
                    // Here a whisker appears when min is at or left of the box's left edge, or
                    // when max is at or right of its right edge.
                    engine.DrawLine(min, boxSize.Top + whiskerWidth, min, boxSize.Bottom - whiskerWidth);
                    engine.DrawLine(min, mean, boxSize.Left, mean);
                }

                if (max >= boxSize.Right)
                {
                    engine.DrawLine(max, boxSize.Top + whiskerWidth, max, boxSize.Bottom - whiskerWidth);
                    engine.DrawLine(max, mean, boxSize.Right, mean);
                }

                if (series.ShowMeanMarks)
                {
                    // The mark coordinates are swapped because the value axis is horizontal.
                    engine.DrawLine(meanY - MeanMarkOffset, mean - MeanMarkOffset, meanY + MeanMarkOffset, mean + MeanMarkOffset);
                    engine.DrawLine(meanY - MeanMarkOffset, mean + MeanMarkOffset, meanY + MeanMarkOffset, mean - MeanMarkOffset);
                }

                if (series.ShowOutliers)
                {
                    foreach (var value in outliers)
                    {
                        engine.DrawEllipse(value, mean, OutlierMarkerSize, OutlierMarkerSize);
                    }
                }

                if (series.ShowInnerPoints)
                {
                    foreach (var value in innerPoints)
                    {
                        engine.DrawEllipse(value, mean, OutlierMarkerSize, OutlierMarkerSize);
                    }
                }
            }
        }

        /// <summary>
        /// Plots one box-whisker series. A box's slot along the x axis runs from x - groupWidth/2 +
        /// seriesIndex*barWidth to the start of the next slot, where barWidth is groupWidth divided
        /// by _noOfSeries. Both widths are scaled by the x step. For example, GroupWidth 0.8, two
        /// series and deltaX 1 put series 1 at x = 3 over 3.0..3.4. The method returns at once when
        /// there are no boxes.
        /// </summary>
        public override void PlotSeries(IRenderEngine engine, ISeries series)
        {
            IBoxWhisker boxWhisker = series as IBoxWhisker;
            List<BoxData> boxList = boxWhisker.GetBoxData();

            if(boxList.Count == 0)
            {
                return;
            }

            var seriesIndex = Chart.Series.IndexOf(series);

            double groupWidth = boxWhisker.GroupWidth;
            IAxis axisX = GetAxisX(series);
            IAxis axisY = GetAxisY(series);
            // Relies on the _noOfSeries count set by AdjustLimits.
            double barWidth = groupWidth / _noOfSeries;
            // The x positions come from value list 1. Duplicates are removed so each distinct x
            // gets one box, matched to boxList by index.
            double[] values0 = series.GetValues(1);

            if (values0 != null)
            {
                values0 = values0.Distinct().ToArray();
                double deltaX = DataInfo.getDeltaX();

                // When DataInfo has no step, the gap between the first two distinct x values is
                // used instead; for example, 10 and 20 give 10.
                if (deltaX <= 0.0
                    && values0.Length > 1)
                {
                    deltaX = Math.Abs(values0[1] - values0[0]);
                }

                // The widths are fractions of one x step, so they are scaled to data units here.
                // With no positive step they stay unscaled.
                if (deltaX > 0.0)
                {
                    groupWidth *= deltaX;
                    barWidth *= deltaX;
                }
            }

            seriesIndex = Chart.Series.IndexOf(series);
            _Style baseStyle = GetStyle(series);
            _Style barStyle = GetSelectedSymStyle(series);
            // A selected-symbol style with no fill takes the series palette color.
            if (barStyle != null && barStyle.Fill == null)
            {
                barStyle.Fill = Chart.GetColor(seriesIndex);
            }

            _Style altStyle = ((IStyleProvider)series).GetStyle("AltStyle");
            // Chart.SelectedIndex counts individual values, BoxData.ValueCount per box, so
            // dividing gives the index of the selected box. The result is -1 when another series
            // is selected.
            int selectedIndex = Chart.SelectedSeries == series
                ? Chart.SelectedIndex / BoxData.ValueCount
                : -1;

            object strokeColor = baseStyle.Stroke;
            object fillColor = baseStyle.Fill;
            // With no explicit colors, stroke and fill both take the palette color and the fill
            // gets transparency. An explicit stroke without a fill gets a translucent palette fill
            // only when the series is selected.
            if (strokeColor == null && fillColor == null)
            {
                strokeColor = fillColor = Chart.GetColor(seriesIndex);
                fillColor = AddTransparency(fillColor);
            }
            else if (fillColor == null && IsSelected(series))
            {
                fillColor = Chart.GetColor(seriesIndex);
                fillColor = AddTransparency(fillColor);
            }

            // Boxes with no matching distinct x value are not drawn.
            var npts = boxList.Count;
            if (values0 != null)
            {
                npts = Math.Min(npts, values0.Length);
            }

            double pos = _pos;
            var hasSymbol = series.HasCustomSymbol;
            var isRotated = Chart.IsRotated();
            var rect = Chart.GetPlotRect();
            // Clipping to the plot area stays in force for the rest of the method and is cleared
            // at its end.
            engine.SetClipRect(rect);

            if (!isRotated)
            {
                if (pos < axisY.GetMin())
                {
                    pos = axisY.GetMin();
                }
                else if (pos > axisY.GetMax())
                {
                    pos = axisY.GetMax();
                }

                axisY.Convert(pos);
                var minX = axisX.GetMin();
                var maxX = axisX.GetMax();
                List<double> linePointsX = null;
                List<double> linePointsY = null;
                // Mean-line points are collected for each drawn box and joined after the loop.
                if(boxWhisker.ShowMeanLine)
                {
                    linePointsX = new List<double>();
                    linePointsY = new List<double>();
                }

                for (int i = 0; i < npts; i++)
                {
                    double x = values0 != null ? values0[i] : i;
                    BoxData box = boxList[i];
                    if (!DataUtils.IsValid(x) || !box.IsValid())
                    {
                        continue;
                    }

                    // p is the first flat value index of this box, in the same index space as
                    // Chart.SelectedIndex.
                    int p = i * BoxData.ValueCount;

                    axisY.Convert(pos);
                    engine.SetFill(fillColor);
                    engine.SetStroke(strokeColor);
                    engine.SetStrokeThickness(baseStyle.StrokeThickness);

                    double boxX1 = x - 0.5 * groupWidth + seriesIndex * barWidth;
                    double boxX2 = x - 0.5 * groupWidth + (seriesIndex + 1) * barWidth;

                    // Boxes that lie wholly outside the visible x range are skipped before
                    // conversion. Partly visible boxes are drawn and clipped.
                    if (boxX1 < minX && boxX2 < minX)
                    {
                        continue;
                    }

                    if (boxX1 > maxX && boxX2 > maxX)
                    {
                        continue;
                    }

                    boxX1 = axisX.Convert(boxX1);
                    boxX2 = axisX.Convert(boxX2);

                    if(!DataUtils.IsValid(boxX1) || !DataUtils.IsValid(boxX2))
                    {
                        continue;
                    }

                    // GapWidth is a fraction of the slot's pixel width, split evenly on both
                    // sides. A 40-pixel slot with GapWidth 0.25 leaves a 30-pixel box inset 5
                    // pixels on each side.
                    double gap = boxWhisker.GapWidth * Math.Abs(boxX2 - boxX1);
                    double firstQuartile = axisY.Convert(box.FirstQuartile);
                    double thirdQuartile = axisY.Convert(box.ThirdQuartile);
                    double min = axisY.Convert(box.Min);
                    double max = axisY.Convert(box.Max);
                    double mean = axisY.Convert(box.Mean);
                    double median = axisY.Convert(box.Median);
                    // Min and Abs keep the width and height non-negative whichever way the axes
                    // run.
                    _Rect size = new _Rect(Math.Min(boxX1, boxX2) + gap / 2, Math.Min(thirdQuartile, firstQuartile), Math.Abs(boxX2 - boxX1) - gap, Math.Abs(firstQuartile - thirdQuartile));

                    var xMean = size.Left + size.Width / 2;
                    List<double> outliers = null;
                    if(boxWhisker.ShowOutliers)
                    {
                        outliers = new List<double>();
                        for (int j = 0; j < box.OutlierPoints.Count; j++)
                        {
                            var outlier = box.OutlierPoints[j];
                            var convertedOutlier = axisY.Convert(outlier);
                            outliers.Add(convertedOutlier);
                        }
                    }
                    
                    if(boxWhisker.ShowMeanLine)
                    {
                        linePointsX.Add(xMean);
                        linePointsY.Add(mean);
                    }

                    List<double> innerPoints = null;
                    if(boxWhisker.ShowInnerPoints)
                    {
                        innerPoints = new List<double>();
                        for (int j = 0; j < box.InnerPoints.Count; j++)
                        {
                            var inner = box.InnerPoints[j];
                            var convertedInnerPoints = axisY.Convert(inner);
                            // Inner points equal to the box's Min or Max are left out, because the
                            // whisker ends already mark those values.
                            if (inner != box.Min && inner != box.Max)
                            {
                                innerPoints.Add(convertedInnerPoints);
                            }
                        }
                    }

                    // Registers one hit-test area for each of the first seven box values. A NaN
                    // value gets a rect that covers the slot from the first to the last Data
                    // element. Any other value gets a 3-pixel square at the box center and the
                    // value's position. The index p + j lets hit results map back to a box and a
                    // value.
                    for (int j = 0; j < 7; j++)
                    {
                        if(double.IsNaN(box.Values[j]))
                        {
                            double dataMin = box.Data.First();
                            double dataMax = box.Data.Last();
                            var convertedMin = axisY.Convert(dataMin);
                            var convertedMax = axisY.Convert(dataMax);
                            HitTester.Add(new RectArea(new _Rect(Math.Min(boxX1, boxX2), Math.Min(convertedMin, convertedMax), Math.Abs(boxX1 - boxX2), Math.Abs(convertedMin - convertedMax)))
                            {
                                Tag = new DataPoint(seriesIndex, p+j, x, box.Values[j])
                            }, seriesIndex);
                        }
                        else
                        {
                            HitTester.Add(new RectArea(new _Rect(xMean - 1.5, axisY.Convert(box.Values[j]) - 1.5, 3, 3))
                            {
                                Tag = new DataPoint(seriesIndex, p + j, x, box.Values[j])
                            }, seriesIndex);
                        }
                    }

                    _Style style = null;
                    // The selection style takes priority. AltStyle applies only to unselected
                    // boxes whose first quartile is negative.
                    if (barStyle != null && i == selectedIndex)
                    {
                        style = barStyle;
                    }

                    if (altStyle != null && style == null)
                    {
                        if (box.FirstQuartile < 0)
                        {
                            style = altStyle;
                        }
                    }

                    // xMean goes into DrawBox's mean parameter and the converted mean goes into
                    // meanY.
                    DrawBox(engine, boxWhisker, seriesIndex, size, style, xMean, min, median, max, mean, outliers, innerPoints);
                }

                if (boxWhisker.ShowMeanLine)
                {
                    // The mean line joins the box centers in the order the boxes were drawn.
                    engine.DrawLines(linePointsX.ToArray(), linePointsY.ToArray());
                }
            }
            else
            {
                // This branch mirrors the upright one: slot positions are converted on axisY and
                // box values on axisX.
                if (pos < axisX.GetMin())
                {
                    pos = axisX.GetMin();
                }
                else if (pos > axisY.GetMax())
                {
                    pos = axisX.GetMax();
                }

                axisX.Convert(pos);
                var minY = axisY.GetMin();
                var maxY = axisY.GetMax();
                List<double> linePointsX = null;
                List<double> linePointsY = null;
                if(boxWhisker.ShowMeanLine)
                {
                    linePointsX = new List<double>();
                    linePointsY = new List<double>();
                }

                for (int i = 0; i < npts; i++)
                {
                    double x = values0 != null ? values0[i] : i;
                    BoxData box = boxList[i];
                    if (!DataUtils.IsValid(x) || !box.IsValid())
                    {
                        continue;
                    }

                    int p = i * BoxData.ValueCount;

                    axisY.Convert(pos);
                    engine.SetFill(fillColor);
                    engine.SetStroke(strokeColor);
                    engine.SetStrokeThickness(baseStyle.StrokeThickness);

                    double boxY1 = x - 0.5 * groupWidth + seriesIndex * barWidth;
                    double boxY2 = x - 0.5 * groupWidth + (seriesIndex + 1) * barWidth;

                    if (boxY1 < minY && boxY2 < minY)
                    {
                        continue;
                    }

                    if (boxY1 > maxY && boxY2 > maxY)
                    {
                        continue;
                    }

                    boxY1 = axisY.Convert(boxY1);
                    boxY2 = axisY.Convert(boxY2);

                    if(!DataUtils.IsValid(boxY1) || !DataUtils.IsValid(boxY2))
                    {
                        continue;
                    }

                    double gap = boxWhisker.GapWidth * Math.Abs(boxY2 - boxY1);
                    double firstQuartile = axisX.Convert(box.FirstQuartile);
                    double thirdQuartile = axisX.Convert(box.ThirdQuartile);
                    double min = axisX.Convert(box.Min);
                    double max = axisX.Convert(box.Max);
                    double mean = axisX.Convert(box.Mean);
                    double median = axisX.Convert(box.Median);
                    // The rect runs from the first to the third quartile horizontally and fills
                    // the slot, less the gap, vertically.
                    _Rect size = new _Rect(Math.Min(firstQuartile, thirdQuartile), Math.Min(boxY1, boxY2) + gap / 2, Math.Abs(firstQuartile - thirdQuartile), Math.Abs(boxY1 - boxY2) - gap);
                    var yMean = size.Top + size.Height / 2;
                    List<double> outliers = null;
                    if(boxWhisker.ShowOutliers)
                    {
                        outliers = new List<double>();
                        for (int j = 0; j < box.OutlierPoints.Count; j++)
                        {
                            var outlier = box.OutlierPoints[j];
                            var convertedOutlier = axisX.Convert(outlier);
                            outliers.Add(convertedOutlier);
                        }
                    }
                    
                    if(boxWhisker.ShowMeanLine)
                    {
                        linePointsX.Add(mean);
                        linePointsY.Add(yMean);
                    }

                    List<double> innerPoints = null;
                    if(boxWhisker.ShowInnerPoints)
                    {
                        innerPoints = new List<double>();
                        for (int j = 0; j < box.InnerPoints.Count; j++)
                        {
                            var inner = box.InnerPoints[j];
                            var convertedInnerPoints = axisX.Convert(inner);
                            if (inner != box.Min && inner != box.Max)
                            {
                                innerPoints.Add(convertedInnerPoints);
                            }
                        }
                    }

                    for (int j = 0; j < 7; j++)
                    {
                        if(double.IsNaN(box.Values[j]))
                        {
                            double dataMin = box.Data.First();
                            double dataMax = box.Data.Last();
                            var convertedMin = axisX.Convert(dataMin);
                            var convertedMax = axisX.Convert(dataMax);
                            HitTester.Add(new RectArea(new _Rect(Math.Min(convertedMin, convertedMax), Math.Min(boxY1, boxY2), Math.Abs(convertedMin - convertedMax), Math.Abs(boxY1 - boxY2)))
                            {
                                // DataPoint takes the value first and x second here, matching the
                                // swapped axes.
                                Tag = new DataPoint(seriesIndex, p + j, box.Values[j], x)
                            }, seriesIndex);
                        }
                        else
                        {
                            HitTester.Add(new RectArea(new _Rect(axisX.Convert(box.Values[j]) - 1.5, yMean - 1.5, 3, 3))
                            {
                                Tag = new DataPoint(seriesIndex, p + j, box.Values[j], x)
                            }, seriesIndex);
                        }
                    }

                    _Style style = null;
                    if (barStyle != null && i == selectedIndex)
                    {
                        style = barStyle;
                    }

                    if (altStyle != null && style == null)
                    {
                        if (box.FirstQuartile < 0)
                        {
                            style = altStyle;
                        }
                    }

                    // The box center goes in as mean and the mean's pixel X goes in as meanY, so
                    // DrawBox's rotated branch gets the arguments it expects.
                    DrawBox(engine, boxWhisker, seriesIndex, size, style, yMean, min, median, max, mean, outliers, innerPoints);
                }

                if (boxWhisker.ShowMeanLine)
                {
                    engine.DrawLines(linePointsX.ToArray(), linePointsY.ToArray());
                }
            }

            // Removes the clip so later drawing is no longer limited to the plot area.
            engine.SetClipRect(null);
        }

        public override void Clear()
        {
            base.Clear();
            // Lets the next AdjustLimits count the box-whisker series again from zero.
            _noOfSeries = 0;
        }

        /// <summary>
        /// Makes integer colors 70% opaque, but only while the data has fewer than 1000 points. Any
        /// other fill is returned unchanged.
        /// </summary>
        protected override object AddTransparency(object fill)
        {
            // Check only for integers
            if (fill is int
                && DataInfo.NPts < 1000)
            {
                fill = RenderUtils.SetOpacity(fill, 0.7);
            }
            return fill;
        }
    }
}
