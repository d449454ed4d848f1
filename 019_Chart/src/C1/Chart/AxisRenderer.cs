/*
 * Measures, lays out and draws one chart axis: tick labels, tick and grid lines, axis line and
 * title, rows of grouped category labels, and a radar or polar form. UpdateActualLimits sets the
 * range and label lists. GetHeight measures the band across the axis and fills annoSize,
 * titleSize, levelHeights and headerSize. Layout stores the rectangles and builds the
 * value-to-pixel converter, and Render or RenderPolar then generates ticks and draws them. Convert
 * returns 0 until Layout runs, and group drawing reads levelHeights, so GetHeight has to run
 * before Render when groups are used. Rendering refills labelBounds, indicatorBounds and
 * trimmedLabels, which HitTest and HitTestLabels search afterwards.
 */
namespace C1.Chart
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Text;

    /// <summary>
    /// One renderer wraps one IAxis for its whole life. The attribute only hides the public class
    /// from editor member lists; it does not change access.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class AxisRenderer
    {
        /// <summary>
        /// The axis whose settings drive every measuring and drawing step; assigned once in the
        /// constructor.
        /// </summary>
        IAxis sourceAxis;
        /// <summary>
        /// The same axis seen as IAxis2, or null when it lacks that interface; the formatter and
        /// title angle lookups check for null before using it.
        /// </summary>
        IAxis2 sourceAxis2;
        /// <summary>
        /// Category or custom label texts, refilled by UpdateActualLimits. When non-empty, Render
        /// and RenderPolar draw these instead of generating numeric or date labels.
        /// </summary>
        private List<string> labelTexts = new List<string>();
        /// <summary>
        /// Largest label size after rotation, in pixels. GetHeightInternal resets and measures it,
        /// GetHeight may enlarge it for group headers, and the margins, staggered offsets and
        /// GetMaxLabelCount all read it.
        /// </summary>
        private _Size annoSize;
        /// <summary>
        /// Axis positions for labelTexts, matched by index; when empty, the texts are placed at 0,
        /// 1, 2 and so on.
        /// </summary>
        private List<double> labelValues = new List<double>();
        private _Size titleSize;
        /// <summary>
        /// Plot rectangle from the last Layout, used as the extent of major and minor gridlines.
        /// </summary>
        private _Rect plotBounds;
        /// <summary>
        /// Rectangle the axis band occupies, set by Layout. Every converter and every label, tick
        /// and group line is placed relative to it.
        /// </summary>
        private _Rect axisBounds;
        /// <summary>
        /// Rectangles of labels already drawn in the current pass; IsFree tests new labels against
        /// them so overlapping ones can be dropped.
        /// </summary>
        private List<_Rect> labelBounds = new List<_Rect>();
        /// <summary>
        /// One entry per group level visited in the last group draw, holding the expand/collapse
        /// marker rectangle or null; HitTest returns positions in this list.
        /// </summary>
        private List<_Rect?> indicatorBounds = new List<_Rect?>();
        /// <summary>
        /// Limits the axis had before the latest UpdateActualLimits, used as the start of the
        /// animated range; NaN before the first update turns animation off.
        /// </summary>
        private double prevMin = double.NaN;
        private double prevMax = double.NaN;
        /// <summary>
        /// Set from the data type in UpdateActualLimits; date axes format and generate their ticks
        /// as OLE automation date numbers.
        /// </summary>
        private bool isDate;
        private bool isNumber;
        /// <summary>
        /// Effective lower limit after explicit Min, data, rounding and empty-range adjustments;
        /// ConvertBack, log tick generation and minor ticks use it.
        /// </summary>
        private double rangeMin;
        private double rangeMax;
        /// <summary>
        /// Label rotation in degrees chosen while measuring: the axis LabelAngle, 0 when unset, or
        /// -45 when auto-rotation finds overlap. Drawing clamps it to ±90.
        /// </summary>
        private double labelAngle;
        /// <summary>
        /// Default date format picked from the range by DateAxisSteps, used when the axis has no
        /// Format.
        /// </summary>
        private string dateFormat;
        /// <summary>
        /// Set when AddLimitLabels inserted an extra limit tick at the front of the tick list;
        /// CalculateMinorTicks skips that many leading entries.
        /// </summary>
        private bool hasMinLabel;
        private bool hasMaxLabel;
        /// <summary>
        /// Explicitly assigned labels keyed by axis value; when null, the CustomLabels getter falls
        /// back to labels built from ItemsSource.
        /// </summary>
        private Dictionary<double, string> customLabels;
        /// <summary>
        /// Cache of labels built from ItemsSource, valid while boundItems and boundPath match the
        /// current source and binding by reference.
        /// </summary>
        private Dictionary<double, string> boundLabels;
        private string boundPath;
        private IEnumerable boundItems;
        /// <summary>
        /// Pixel width labels are trimmed or wrapped to; 0 turns trimming and wrapping off in
        /// DrawMeasuredLabel.
        /// </summary>
        private double wrapWidth;
        /// <summary>
        /// Major unit computed in the last Render or RenderPolar pass; NaN before that or when the
        /// range is NaN.
        /// </summary>
        private double autoMajorUnit = double.NaN;
        /// <summary>
        /// Heights of the group rows across the axis, with index 0 for the base label row; filled
        /// by GetHeight and read when groups are drawn.
        /// </summary>
        private int[] levelHeights;
        /// <summary>
        /// Overall data range over which the GroupProvider builds its levels; null when no series
        /// supplied numeric or date values.
        /// </summary>
        internal IRange groupRange;
        /// <summary>
        /// Offset and scale of the linear or logarithmic mapping built by UpdateConversion: pixel =
        /// convOffset + convScale × value, or × ln(value) for log axes.
        /// </summary>
        private double convOffset;
        private double convScale;
        /// <summary>
        /// The active value-to-pixel function, switched by UpdateConversion among ConvertLinear,
        /// ConvertLog and ConvertCustom.
        /// </summary>
        private Func<double, double> converter;
        /// <summary>
        /// Optional user mapping and its inverse, set by SetCustomConversion; when present they
        /// replace the built-in conversions.
        /// </summary>
        private Func<double, double, double, double> customConvert;
        private Func<double, double, double, double> customConvertBack;
        private bool verticalText;
        /// <summary>
        /// Full texts and on-screen rectangles of labels drawn shortened. The list is cleared at
        /// the start of each Render, so HitTestLabels only sees the current pass.
        /// </summary>
        private List<AxisLabel> trimmedLabels = new List<AxisLabel>();

        /// <summary>
        /// Starts with the linear converter whose offset and scale are still 0, so Convert returns
        /// 0 for every value until Layout calls UpdateConversion.
        /// </summary>
        public AxisRenderer(IAxis axis)
        {
            sourceAxis = axis;
            sourceAxis2 = axis as IAxis2;
            converter = ConvertLinear;
        }

        /// <summary>
        /// True only after UpdateActualLimits saw a number or date data type; animated limits are
        /// limited to such axes.
        /// </summary>
        private bool HasTypedData
        {
            get { return isNumber || isDate; }
        }

        /// <summary>
        /// While an animated chart animates its axes, interpolates from the previous lower limit to
        /// the new one by chart progress: prevMin 0, rangeMin 10 and Progress 0.25 give 2.5.
        /// Outside animation, or when the previous range was empty or unknown, it is just rangeMin.
        /// </summary>
        public double ActualMin
        {
            get
            {
                var chart = sourceAxis.Chart as IAnimatedChart;
                if (chart != null && chart.IsAnimating && HasTypedData && chart.AnimateAxes && !double.IsNaN(prevMin) && prevMin != prevMax)
                {
                    return prevMin + (chart.Progress * (rangeMin - prevMin));
                }
                return rangeMin;
            }
        }

        /// <summary>
        /// Mirror of ActualMin for the upper limit, moving from prevMax towards rangeMax under the
        /// same conditions.
        /// </summary>
        public double ActualMax
        {
            get
            {
                var chart = sourceAxis.Chart as IAnimatedChart;
                if (chart != null && chart.IsAnimating && HasTypedData && chart.AnimateAxes && !double.IsNaN(prevMax) && prevMin != prevMax)
                {
                    return prevMax + (chart.Progress * (rangeMax - prevMax));
                }
                return rangeMax;
            }
        }

        public _Rect AxisRect
        {
            get { return axisBounds; }
        }

        /// <summary>
        /// Settable, so callers can override the measured size that the margins and staggered
        /// offsets read.
        /// </summary>
        public _Size AnnoSize
        {
            get { return annoSize; }
            set { annoSize = value; }
        }

        public _Size TitleSize
        {
            get { return titleSize; }
        }

        /// <summary>
        /// An explicit axis MajorUnit wins; otherwise the unit computed in the last render pass,
        /// which is NaN before any rendering.
        /// </summary>
        public double ActualMajorUnit
        {
            get
            {
                if (!double.IsNaN(sourceAxis.MajorUnit))
                {
                    return sourceAxis.MajorUnit;
                }
                return autoMajorUnit;
            }
        }

        /// <summary>
        /// Falls back to half the computed major unit, so an automatic major unit of 20 gives 10;
        /// NaN when neither is known.
        /// </summary>
        public double ActualMinorUnit
        {
            get
            {
                if (!double.IsNaN(sourceAxis.MinorUnit))
                {
                    return sourceAxis.MinorUnit;
                }
                else if (!double.IsNaN(autoMajorUnit))
                {
                    return 0.5 * autoMajorUnit;
                }
                return double.NaN;
            }
        }

        /// <summary>
        /// Half the largest label width, widened to the group header width when headers exist:
        /// labels 40 wide and a header 30 wide give max(20, 30) = 30.
        /// </summary>
        public double MarginLeft
        {
            get { return Math.Max(0.5 * AnnoSize.Width, headerSize.Width); }
        }

        /// <summary>
        /// Only half the label width; the header reservation applies to the left and top margins.
        /// </summary>
        public double MarginRight
        {
            get { return 0.5 * AnnoSize.Width; }
        }

        public double MarginTop
        {
            get { return Math.Max(0.5 * AnnoSize.Height, headerSize.Height); }
        }

        public double MarginBottom
        {
            get { return 0.5 * AnnoSize.Height; }
        }

        /// <summary>
        /// True only when GetHeight measured a header with both sides non-zero.
        /// </summary>
        public bool HasHeader
        {
            get { return headerSize.Width > 0 && headerSize.Height > 0; }
        }

        /// <summary>
        /// Largest group header text size, measured in GetHeight when the GroupProvider supplies
        /// headers; it starts as zero.
        /// </summary>
        private _Size headerSize;
        /// <summary>
        /// Levels of named value ranges for grouped category labels. The first level's names also
        /// serve as Render's ordinary labels when no custom labels or labelTexts exist.
        /// </summary>
        private List<IEnumerable<DoubleRange>> groupedLabels;
        public List<IEnumerable<DoubleRange>> AxisGroupedLabels
        {
            get { return groupedLabels; }
            set
            {
                // Only a change of reference is stored; assigning the same list instance again
                // does nothing.
                if (groupedLabels != value)
                {
                    groupedLabels = value;
                }
            }
        }

        /// <summary>
        /// When set to Bar, the group drawing code takes the same branches as for a rotated chart,
        /// and GetGroupPosition resolves Auto to Left.
        /// </summary>
        public ChartType? ChartType { get; set; }
        /// <summary>
        /// Returns the thickness of the axis band across the axis, in pixels. As side effects it
        /// sets annoSize, levelHeights, headerSize, groupRange and titleSize. Grouped labels
        /// measure each level; a GroupProvider measures the base row plus each provider level with
        /// a fixed margin; otherwise only the ordinary label row is measured. The title's rotated
        /// height is added at the end. maxw is the available length along the axis, used to decide
        /// automatic label rotation.
        /// </summary>
        public double GetHeight(IRenderEngine engine, double maxw)
        {
            var axis = sourceAxis;
            double height = 2;

            // Positive values hide levels numbered below them, negative values hide levels
            // numbered above their magnitude, and 0 shows all. With 2, level 1 is hidden; with -2,
            // levels 3 and up are hidden.
            int visLevel = axis.GroupVisibilityLevel;

            var strokeGroup = axis.GetGroupStyle();
            // Group line thickness is added to each row; 0 without a group style.
            double gps = strokeGroup == null ? 0d : strokeGroup.StrokeThickness;

            if (AxisGroupedLabels != null && AxisGroupedLabels.Any())
            {
                Queue<int> q = new Queue<int>();
                int i = 0;
                foreach (var metaPair in AxisGroupedLabels)
                {
                    i++;
                    // Hidden levels still get a zero entry, so levelHeights stays index-aligned
                    // with AxisGroupedLabels.
                    if ((visLevel > 0 && i < visLevel) || (visLevel < 0 && i > -visLevel))
                    {
                        q.Enqueue(0);
                    }
                    else
                    {
                        // Only the first level passes false for isRotated, the flag that lets
                        // GetHeightInternal apply label rotation. A full stroke is added once any
                        // entry is queued, even a hidden zero, and half a stroke for the very
                        // first: a measured 17.6 with stroke 1 gives Round(18.1) = 18.
                        int labelHeight = (int)Math.Round(GetHeightInternal(engine, axis, maxw, 
                            metaPair.Select(p => p.Name).ToList(), metaPair != AxisGroupedLabels.FirstOrDefault()) +
                            (q.Any() ? gps : gps / 2));
                        q.Enqueue(labelHeight);
                    }
                }
                levelHeights = q.ToArray();
                // Adds half a stroke for the outer edge. Math.Round uses banker's rounding, so a
                // 1-pixel stroke adds Round(0.5) = 0.
                height = q.Sum() + (int)Math.Round(gps / 2);
            }
            else if (axis.GroupProvider != null)
            {
                // Fixed gap, in pixels, added to the base row and to every provider level.
                int GroupAxisMargin = 5;
                var rangeMaxHeight = GetHeightInternal(engine, axis, maxw);
                groupRange = null;
                var pointList = new Queue<_Point>();
                // Collects the smallest and largest value of every series bound to this axis,
                // either directly or, when the series has no axis of its own, through the chart's
                // default axis of this type.
                foreach (var s in axis.Chart.Series)
                {
                    var xAxis = axis.AxisType == AxisType.X ? s.AxisX : s.AxisY;
                    var yAxis = axis.AxisType == AxisType.X ? axis.Chart.AxisX : axis.Chart.AxisY;
                    var chartType = s.ChartType ?? s.Chart.ChartType;
                    var rotated = s.Chart.IsRotated();
                    if (xAxis == axis || (xAxis == null && yAxis == axis))
                    {
                        // Bar or rotated charts read value set 1 for a Y axis and set 0 for an X
                        // axis. Other charts read set 1 for an X axis and set 0 for a Y axis.
                        var values = (chartType == C1.Chart.ChartType.Bar || rotated) && axis.AxisType == AxisType.Y ||
                                                    chartType != C1.Chart.ChartType.Bar && !rotated && axis.AxisType == AxisType.X
                            ? s.GetValues(1)
                            : s.GetValues(0);
                        if (values != null && values.Any())
                        {
                            // Each series contributes one point holding its minimum in X and its
                            // maximum in Y.
                            pointList.Enqueue(new _Point(values.Min(), values.Max()));
                        }
                    }
                }
                if (pointList != null && pointList.Any())
                {
                    // The group range spans the lowest minimum to the highest maximum, as numbers
                    // or converted to dates. For any other data type it stays null, and every
                    // provider level then keeps height 0.
                    if (isNumber)
                    {
                        groupRange = new DoubleRange(null, System.Convert.ToDouble(pointList.Select(p => p.X).Min()),
                            System.Convert.ToDouble(pointList.Select(p => p.Y).Max()));
                    }
                    else if (isDate)
                    {
                        groupRange = new TimeRange(null, DataUtils.FromOADate(pointList.Select(p => p.X).Min()),
                            DataUtils.FromOADate(pointList.Select(p => p.Y).Max()));
                    }
                }
                // levelHeights gets one slot for the base label row plus one per provider level;
                // the base row includes the margin and half a stroke.
                int lvls = axis.GroupProvider.GetLevels(groupRange);
                levelHeights = new int[1 + lvls];
                levelHeights[0] = (int)Math.Round(rangeMaxHeight + GroupAxisMargin + gps / 2);
                // Provider levels are measured only when a group range exists; hidden levels get
                // 0.
                for (int lvl = 1; lvl < levelHeights.Length && groupRange != null; lvl++)
                {
                    var l = axis.GroupProvider.GetRanges(groupRange, lvl);
                    if ((visLevel > 0 && lvl < visLevel) || (visLevel < 0 && lvl > -visLevel))
                    {
                        levelHeights[lvl] = 0;
                    }
                    else
                    {
                        var names = l == null ? null : l.Select(p => p.Name).ToList();
                        int labelHeight = (int)Math.Round(GetHeightInternal(engine, axis, maxw, names, true)
                            + GroupAxisMargin + gps);
                        // A level whose provider returned no ranges takes no space.
                        if (names == null)
                        {
                            labelHeight = 0;
                        }
                        levelHeights[lvl] = labelHeight;
                    }
                }
                height = levelHeights.Sum() + (int)Math.Round(gps);

                // Headers are measured after levelHeights is sized, because GetGroupMaxSize asks
                // for one header per entry. Doubling into annoSize makes the half-size right and
                // bottom margins also reserve the header size.
                headerSize = GetGroupMaxSize(engine);
                annoSize.Width = Math.Max(annoSize.Width, headerSize.Width * 2);
                annoSize.Height = Math.Max(annoSize.Height, headerSize.Height * 2);
            }
            else
            {
                height = GetHeightInternal(engine, axis, maxw);
            }

            // title size
            if (!string.IsNullOrEmpty(sourceAxis.Title))
            {
                // Title style and angle come from the axis; a NaN angle means the default
                // orientation.
                var s = sourceAxis.Title;
                var f = ((IStyleProvider)sourceAxis).GetStyle("Title");
                var ang = ActualTitleAngle;
                engine.SetFont(f.Font);
                // Without an explicit angle, or with vertical text, the text box is measured
                // unrotated.
                if (double.IsNaN(ang) || f.VerticalText)
                {
                    titleSize = RenderUtils.MeasureString(engine, s, f.VerticalText);
                }
                else
                {
                    titleSize = RenderUtils.MeasureString(engine, s, false);
                    ang = ang * Math.PI / 180;
                    double w2 = titleSize.Width;
                    double h2 = titleSize.Height;
                    double cost = Math.Abs(Math.Cos(ang));
                    double sint = Math.Abs(Math.Sin(ang));
                    // Bounding box of the rotated title: w·|cos θ| + h·|sin θ| by w·|sin θ| +
                    // h·|cos θ|, so 100 by 20 at 90 degrees becomes 20 by 100.
                    titleSize.Width = w2 * cost + h2 * sint;
                    titleSize.Height = w2 * sint + h2 * cost;

                    // For a vertical axis the band thickness runs along screen X, so the width of
                    // the rotated box becomes the height that is added.
                    if (this.IsVertical())
                    {
                        w2 = titleSize.Width;
                        titleSize.Width = titleSize.Height;
                        titleSize.Height = w2;
                    }
                }
                // The title adds its full height on top of labels, ticks and group rows.
                height += titleSize.Height;
            }
            return height;
        }

        /// <summary>
        /// Measures the ordinary label row. It sets labelAngle, VerticalText, wrapWidth and
        /// annoSize, and returns label size times staggered lines plus fixed padding plus the tick
        /// length outside the axis. With text labels each string is measured. With numeric labels
        /// only two formatted values just outside the range are measured, as an estimate of the
        /// widest tick text.
        /// </summary>
        private double GetHeightInternal(IRenderEngine engine, IAxis axis, double maxw)
        {
            var min = axis.GetMin();
            var max = axis.GetMax();
            var range = max - min;
            var precision = (int)this.GetPrecision(range);
            // Math.Round accepts only 0 to 15 decimals and throws otherwise. Out-of-range
            // precision, including the negative value GetPrecision returns for a range such as
            // 100, falls back to 0.
            if (precision < 0 || precision > 15)
            {
                precision = 0;
            }
            // The formatted samples are taken 10% beyond each end: a range of 0 to 100 measures
            // the texts for -10 and 110.
            var delta = 0.1 * range;
            var labels = this.labelTexts;
            var ang = axis.LabelAngle;
            labelAngle = double.IsNaN(ang) ? 0d : ang;
            if (sourceAxis.Labels)
            {
                var style = ((IStyleProvider)sourceAxis).GetStyle(null);
                engine.SetFont(style.Font);
                // Also read by DrawMeasuredLabel during Render.
                VerticalText = style.VerticalText;
                // labels
                if (labels != null && labels.Count > 0)
                {
                    // Word-wrapped labels may span as many unit widths as there are staggered
                    // lines: 2 lines and 30 pixels per unit give a 60-pixel wrap width. Convert
                    // reflects the last Layout, so a measure taken before any Layout uses the
                    // initial mapping.
                    if (sourceAxis.OverlappingLabels == OverlappingLabels.WordWrap)
                    {
                        // set wrap width
                        wrapWidth = sourceAxis.StaggeredLines * (Convert(min + 1) - Convert(min));
                    }
                    // annoSize becomes the largest width and the largest height found, possibly
                    // from different labels; null entries are skipped.
                    annoSize = new _Size();
                    for (int j = 0; j < labels.Count; j++)
                    {
                        // loop over the labels.
                        if (labels[j] != null)
                        {
                            var s = labels[j];
                            if (sourceAxis.OverlappingLabels == OverlappingLabels.WordWrap)
                            {
                                // Wrapping before measuring lets the height include the extra
                                // lines.
                                s = RenderUtils.Wrap(engine, s, wrapWidth, 0);
                            }
                            var d = RenderUtils.MeasureString(engine, s, VerticalText);
                            if (d.Width > annoSize.Width)
                            {
                                annoSize.Width = d.Width;
                            }
                            if (d.Height > annoSize.Height)
                            {
                                annoSize.Height = d.Height;
                            }
                        }
                    }

                    // auto-rotate X-axis labels if they don't fit
                    if (double.IsNaN(ang) && axis.AxisType == AxisType.X)
                    {
                        // Only unset angles on X axes are auto-rotated. Setting ang as well makes
                        // the rotation block below enlarge annoSize for the -45 degree labels.
                        if (this.LabelsOverlap(engine, maxw))
                        {
                            ang = labelAngle = -45;
                        }
                        else
                        {
                            labelAngle = 0;
                        }
                    }
                }
                else
                {
                    // get the maximum string length.
                    var max_str = "";
                    // Natural-log axes round the limits in log space, so the samples are the limit
                    // values themselves rather than values 10% beyond them. Other log bases use
                    // the linear samples.
                    var end_str = "";
                    if (sourceAxis.LogBase == Math.E)
                    {
                        var s = Math.Exp(Math.Round(Math.Log(min), precision));
                        var e = Math.Exp(Math.Round(Math.Log(max), precision));
                        max_str = FormatValue(s);
                        end_str = FormatValue(e);
                    }
                    else if (!double.IsNaN(min) && !double.IsNaN(max) && !double.IsNaN(delta))
                    {
                        max_str = FormatValue(Math.Round(min - delta, precision));
                        end_str = FormatValue(Math.Round(max + delta, precision));
                    }
                    // annoSize takes the larger width and the larger height of the two samples.
                    var sz = engine.MeasureString(max_str);
                    annoSize = sz;
                    sz = engine.MeasureString(end_str);
                    if (sz.Width > annoSize.Width)
                    {
                        annoSize.Width = sz.Width;
                    }
                    if (sz.Height > annoSize.Height)
                    {
                        annoSize.Height = sz.Height;
                    }
                }

                // take into account rotated labels when caluclating the maximum label size
                if (!double.IsNaN(ang) && ang != 0 && !(axis.Chart is IRadarChart))
                {
                    // Same rotated bounding box as for the title: a 60 by 14 label at -45 degrees
                    // becomes about 52.3 by 52.3. Radar charts keep the unrotated size.
                    if (ang > 90) ang = 90;
                    else if (ang < -90) ang = -90;
                    var theta = ang * Math.PI / 180;
                    var w = annoSize.Width;
                    var h = annoSize.Height;


                    annoSize.Width = w * Math.Abs(Math.Cos(theta)) + h * Math.Abs(Math.Sin(theta));
                    annoSize.Height = w * Math.Abs(Math.Sin(theta)) + h * Math.Abs(Math.Cos(theta));
                }
            }
            else
            {
                // Labels switched off take no space, leaving only padding and ticks.
                annoSize = new _Size();
            }

            // calculate axis height including labels, ticks, title
            double w0 = 2;
            // add more space between labels and x axis title.
            if (axis.AxisType == AxisType.X)
            {
                // X axes stack label heights, one per staggered line; Y axes stack label widths
                // and add 6 more pixels. Labels 14 high on 2 lines give 2 + 28 = 30 before ticks.
                w0 += annoSize.Height * axis.StaggeredLines;
            }
            else
            {
                w0 += annoSize.Width * axis.StaggeredLines + 4 + 2;
            }
            // add tick space
            double margin = 0;
            // Each tick mark runs from 0.5·(dir−1)·length to 0.5·(1+dir)·length relative to the
            // axis line, so only its outer part, 0.5·(1+dir)·length, needs room. That is the full
            // length for Outside, half for Cross and none for Inside. The larger of the major and
            // minor needs is added.
            double _tl = sourceAxis.TickLength;
            double dir = 1;
            var tm = sourceAxis.MajorTickMarks;
            if (tm == TickMark.Outside)
            {
                dir = 1;
            }
            else if (tm == TickMark.Inside)
            {
                dir = -1;
            }
            else if (tm == TickMark.Cross)
            {
                dir = 0;
            }
            if (tm != TickMark.None)
            {
                margin = 0.5 * (1 + dir) * _tl;
            }
            tm = sourceAxis.MinorTickMarks;
            if (tm == TickMark.Outside)
            {
                dir = 1;
            }
            else if (tm == TickMark.Inside)
            {
                dir = -1;
            }
            else if (tm == TickMark.Cross)
            {
                dir = 0;
            }
            if (tm != TickMark.None)
            {
                margin = Math.Max(margin, 0.5 * (1 + dir) * _tl);
            }
            w0 += margin;
            return w0;
        }

        /// <summary>
        /// Measuring variant used for group rows. The given names are measured without wrapping or
        /// staggering, the angle is not clamped, and rotation is applied only when isRotated is
        /// false. The auto-rotate check still looks at labelTexts, not the names passed in. When
        /// names is null or empty it falls back to the numeric samples.
        /// </summary>
        private double GetHeightInternal(IRenderEngine engine, IAxis axis, double maxw, List<string> labels, bool isRotated = true)
        {
            var min = axis.GetMin();
            var max = axis.GetMax();
            var range = max - min;
            var precision = (int)this.GetPrecision(range);
            if (precision < 0 || precision > 15)
            {
                precision = 0;
            }
            var delta = 0.1 * range;
            var ang = axis.LabelAngle;
            labelAngle = double.IsNaN(ang) ? 0d : ang;

            if (sourceAxis.Labels)
            {
                var style = ((IStyleProvider)sourceAxis).GetStyle(null);
                engine.SetFont(style.Font);

                // annoSize is reset and becomes the largest width and height of the names, as in
                // the other overload.
                if (labels != null && labels.Count > 0)
                {
                    annoSize = new _Size();
                    for (int j = 0; j < labels.Count; j++)
                    {
                        if (labels[j] != null)
                        {
                            var d = engine.MeasureString(labels[j]);
                            if (d.Width > annoSize.Width)
                            {
                                annoSize.Width = d.Width;
                            }
                            if (d.Height > annoSize.Height)
                            {
                                annoSize.Height = d.Height;
                            }
                        }
                    }

                    // auto-rotate X-axis labels if they don't fit
                    if (double.IsNaN(ang) && axis.AxisType == AxisType.X)
                    {
                        if (this.LabelsOverlap(engine, maxw))
                        {
                            ang = labelAngle = -45;
                        }
                        else
                        {
                            labelAngle = 0;
                        }
                    }
                }
                else
                {
                    // get the maximum string length.
                    var max_str = "";
                    var end_str = "";
                    // Same numeric sampling as the other overload.
                    if (sourceAxis.LogBase == Math.E)
                    {
                        var s = Math.Exp(Math.Round(Math.Log(min), precision));
                        var e = Math.Exp(Math.Round(Math.Log(max), precision));
                        max_str = FormatValue(s);
                        end_str = FormatValue(e);
                    }
                    else if (!double.IsNaN(min) && !double.IsNaN(max) && !double.IsNaN(delta))
                    {
                        max_str = FormatValue(Math.Round(min - delta, precision));
                        end_str = FormatValue(Math.Round(max + delta, precision));
                    }
                    var sz = engine.MeasureString(max_str);
                    annoSize = sz;
                    sz = engine.MeasureString(end_str);
                    if (sz.Width > annoSize.Width)
                    {
                        annoSize.Width = sz.Width;
                    }
                    if (sz.Height > annoSize.Height)
                    {
                        annoSize.Height = sz.Height;
                    }
                }

                // take into account rotated labels when caluclating the maximum label size
                if (!isRotated && !double.IsNaN(ang) && ang != 0 && !(axis.Chart is IRadarChart))
                {
                    // Rotation enlarges the size only for the first group level, where GetHeight
                    // passes isRotated as false.
                    var theta = ang * Math.PI / 180;
                    var w = annoSize.Width;
                    var h = annoSize.Height;
                    annoSize.Width = w * Math.Abs(Math.Cos(theta)) + h * Math.Abs(Math.Sin(theta));
                    annoSize.Height = w * Math.Abs(Math.Sin(theta)) + h * Math.Abs(Math.Cos(theta));
                }
            }
            else
            {
                annoSize = new _Size();
            }
            // Base padding plus the row's label size in the band direction; unlike the ordinary
            // row, staggered lines do not multiply it.
            double w0 = 2;
            // add more space between labels and x axis title.
            if (axis.AxisType == AxisType.X)
            {
                w0 += annoSize.Height;
            }
            else
            {
                w0 += annoSize.Width + 4 + 2;
            }
            double tspc = 0;
            double _tl = sourceAxis.TickLength;
            double dir = 1;
            var tm = sourceAxis.MajorTickMarks;
            if (tm == TickMark.Outside)
            {
                dir = 1;
            }
            else if (tm == TickMark.Inside)
            {
                dir = -1;
            }
            else if (tm == TickMark.Cross)
            {
                dir = 0;
            }
            if (tm != TickMark.None)
            {
                tspc = 0.5d * (1d + dir) * _tl;
            }
            tm = sourceAxis.MinorTickMarks;
            if (tm == TickMark.Outside)
            {
                dir = 1;
            }
            else if (tm == TickMark.Inside)
            {
                dir = -1;
            }
            else if (tm == TickMark.Cross)
            {
                dir = 0;
            }
            if (tm != TickMark.None)
            {
                tspc = Math.Max(tspc, 0.5d * (1d + dir) * _tl);
            }
            // The outer tick extent is reserved twice here, once on each side of the row.
            w0 += tspc * 2;
            return w0;
        }

        /// <summary>
        /// Stores the plot rectangle for gridlines and the axis rectangle for placement, then
        /// rebuilds the converter from the new axisBounds; pixel values taken before this call
        /// belong to the old layout. For a vertical axis the rectangle is rebuilt passing Height
        /// before Width.
        /// </summary>
        public void Layout(_Rect axisRect, _Rect plotRect)
        {
            var vertical = this.IsVertical();

            plotBounds = plotRect;
            if (vertical)
            {
                axisBounds = new _Rect(axisRect.Left, axisRect.Top, axisRect.Height, axisRect.Width);
            }
            else
            {
                axisBounds = axisRect;
            }

            this.UpdateConversion();
        }

        private bool IsVertical()
        {
            // Only Y axes are vertical; chart rotation is not considered here.
            return sourceAxis.AxisType == AxisType.Y;
        }

        private bool IsNearSide()
        {
            // Every position except Top and Right counts as the near side, including Auto.
            // Near-side vertical axes put labels left of the line; near-side horizontal axes put
            // them below it.
            return sourceAxis.Position != Position.Top && !(sourceAxis.Position == Position.Right);
        }

        /// <summary>
        /// Draws the whole axis for one pass. It chooses the major unit and first tick, builds
        /// ticks and labels from the first available source, and draws gridlines, major ticks and
        /// labels per tick. Minor ticks and group rows follow, then the axis line and title. offset
        /// moves labels, ticks and the axis line that many pixels further from the plot. The
        /// ICustomRendering hooks can cancel the pass before anything is drawn.
        /// </summary>
        public void Render(IRenderEngine engine, double offset = 0)
        {
            ClearLabels();

            // An axis with no position or an empty rectangle draws nothing. Trimmed labels are
            // already cleared, but labelBounds and indicatorBounds keep their old contents.
            if (sourceAxis.Position == Position.None || sourceAxis.Rect == _Rect.Empty)
            {
                return;
            }

            var custom = sourceAxis as ICustomRendering;
            // OnRendering returning false cancels the pass; OnRendered runs only after a pass that
            // was not cancelled.
            if (custom != null && !custom.OnRendering(engine))
            {
                return;
            }

            var angle = labelAngle;
            if (angle > 90) angle = 90;
            else if (angle < -90) angle = -90;

            var vertical = this.IsVertical();
            var nearSide = this.IsNearSide();

            var min = sourceAxis.GetMin();
            var max = sourceAxis.GetMax();
            var range = max - min;

            var s0 = ((IStyleProvider)sourceAxis).GetStyle(null);
            VerticalText = s0.VerticalText;

            // set actual range
            autoMajorUnit = double.NaN;
            // With a NaN range, labels, ticks, grids and groups are skipped, but the axis line and
            // title are still drawn below.
            if (!double.IsNaN(range))
            {
                var majorUnit = this.CalculateMajorUnit();
                if (majorUnit == 0)
                {
                    // Fallback unit of a tenth of the next nice number above the range: range 37
                    // gives NiceNumber 50 and a unit of 5.
                    majorUnit = this.NiceNumber(range) * 0.1;
                }
                autoMajorUnit = majorUnit;
                // Tick count for the generators: range 100 with unit 20 gives Floor(5) + 1 = 6.
                var count = (int)(Math.Floor(range / majorUnit) + 1d);
                var ticks = new List<double>();
                var labels = new List<string>();
                labelBounds.Clear();

                // Histogram bin axes start at the minimum, other axes at the first multiple of the unit.
                double LowerVisibleEdgeOfAxisM = 0d;
                if ((sourceAxis.AxisType == AxisType.X ^ sourceAxis.Chart.IsRotated()) &&
                    sourceAxis.Chart.Series.Any(s => RenderUtils.IsHistogram(s.ChartType)))
                {
                    LowerVisibleEdgeOfAxisM = min;
                }
                else
                {
                    // Rounds down to a multiple of the unit and steps up once if that fell below
                    // min: min 3 and unit 5 give 0, then 5.
                    LowerVisibleEdgeOfAxisM = Math.Floor(min / majorUnit) * majorUnit;
                    if (LowerVisibleEdgeOfAxisM < min)
                    {
                        LowerVisibleEdgeOfAxisM = LowerVisibleEdgeOfAxisM + majorUnit;
                    }
                }

                // True when text labels are placed at indices 0, 1, 2. MajorUnit then thins the
                // labels, and trimming gets a wrap width.
                bool finalTickisSet = false;

                // Label sources in priority order: custom or bound labels filtered to the visible
                // range, then labelTexts, then the first grouped level, then generated date,
                // linear or log labels.
                if (CustomLabels != null && CustomLabels.Count > 0)
                {
                    for (int k = 0; k < CustomLabels.Count; k++)
                    {
                        var pair = CustomLabels.ElementAt(k);
                        if (pair.Key >= min && pair.Key <= max)
                        {
                            ticks.Add(pair.Key);
                            labels.Add(pair.Value);
                        }
                    }
                }
                else if (labelTexts != null && labelTexts.Count > 0)
                {
                    // The field lists are used directly, not copied; nothing below adds to them.
                    labels = labelTexts;
                    if (labelValues.Count == 0)
                    {
                        finalTickisSet = true;
                        for (int k = 0; k < labels.Count; k++)
                        {
                            ticks.Add(k);
                        }
                    }
                    else
                    {
                        ticks = labelValues;
                    }
                }
                else if (AxisGroupedLabels != null && AxisGroupedLabels.Any())
                {
                    // The first grouped level's names become the labels, placed like labelTexts.
                    labels = AxisGroupedLabels.FirstOrDefault().Select(p => p.Name).ToList();
                    if (labelValues.Count == 0)
                    {
                        finalTickisSet = true;
                        for (int k = 0; k < labels.Count; k++)
                        {
                            ticks.Add(k);
                        }
                    }
                    else
                    {
                        ticks = labelValues;
                    }
                }
                else if (isDate)
                {
                    this.GenerateDateLabels(LowerVisibleEdgeOfAxisM, count, ticks, labels);
                }
                else if (double.IsNaN(sourceAxis.LogBase))
                {
                    this.GenerateLinearLabels(LowerVisibleEdgeOfAxisM, count, majorUnit, ticks, labels);
                }
                else
                {
                    // Log labels use the stored range and the axis MajorUnit, not the computed
                    // unit.
                    this.GenerateLogLabels(rangeMin, rangeMax, sourceAxis.MajorUnit, ticks, labels, true);
                }

                // Only as many ticks are drawn as both lists can supply.
                count = Math.Min(ticks.Count, labels.Count);
                var _tl = sourceAxis.TickLength;
                double dir = 1;
                var tm = sourceAxis.MajorTickMarks;
                if (tm == TickMark.Outside)
                {
                    dir = 1;
                }
                else if (tm == TickMark.Inside)
                {
                    dir = -1;
                }
                else if (tm == TickMark.Cross)
                {
                    dir = 0;
                }
                // Tick start and end offsets from the axis line: with length 5, Outside gives 0 to
                // 5, Inside −5 to 0 and Cross −2.5 to 2.5.
                var t1 = 0.5 * (dir - 1) * _tl;
                var t2 = 0.5 * (1 + dir) * _tl;
                var ha = this.GetLabelAlignment(vertical);
                var majorGridStyle = ((IStyleProvider)sourceAxis).GetStyle("MajorGrid");
                // A chart that converts styles may adjust the grid style before it is used.
                if (sourceAxis.Chart is IStyleConverter)
                {
                    ((IStyleConverter)sourceAxis.Chart).Convert(sourceAxis, majorGridStyle, "MajorGrid");
                }
                var s1 = s0;
                engine.SetFill(s0.Stroke);
                engine.SetFont(s0.Font);

                // Zero or negative staggered line counts are treated as one line.
                int staggeredLines = sourceAxis.StaggeredLines > 0 ? sourceAxis.StaggeredLines : 1;

                // index-based labels that are trimmed or wrapped get a wrap width.
                if (finalTickisSet && (sourceAxis.OverlappingLabels == OverlappingLabels.Trim || sourceAxis.OverlappingLabels == OverlappingLabels.WordWrap))
                {
                    // set wrap width
                    wrapWidth = staggeredLines * (Convert(min + 1) - Convert(min));
                }
                else
                {
                    // Any other label source or overflow mode turns trimming and wrapping off for
                    // this pass.
                    wrapWidth = 0;
                }

                // With grouped labels and a visibility level above 1, the base labels are hidden.
                bool axisRenderGroups = AxisGroupedLabels != null && AxisGroupedLabels.Count > 0 && sourceAxis.GroupVisibilityLevel > 1;
                for (int k = 0; k < count; k++)
                {
                    // Labels alternate across staggered rows: with 2 lines, odd indices move
                    // outward by one label size.
                    int layer = k % staggeredLines; // for staggered axis.
                    var t = ticks[k];
                    var str = labels[k];

                    var labelVisibility = sourceAxis.Labels && str != null && !axisRenderGroups;
                    // For index labels MajorUnit acts as a skip count: 3 keeps labels 0, 3 and 6.
                    if (labelVisibility && finalTickisSet && sourceAxis.MajorUnit > 0)
                    {
                        if ((k % sourceAxis.MajorUnit) != 0)
                        {
                            labelVisibility = false;
                        }
                    }

                    // Ticks outside the current axis limits draw nothing.
                    if (t >= min && t <= max)
                    {
                        string fullstr;
                        // The full text stored for shortened labels comes from an ItemsSource that
                        // implements IFormatValue. Otherwise it is empty, and DrawMeasuredLabel
                        // falls back to the drawn text.
                        var vf = sourceAxis.ItemsSource as IFormatValue;
                        fullstr = vf != null ? vf.Format(t) : "";
                        bool showgrid = sourceAxis.MajorGrid;
                        if (vertical)
                        {
                            var yc = Convert(t);
                            // The label at the bottom end is dropped when IsCrossingLabel reports
                            // that the X axis already shows a label at its minimum there.
                            if (yc == axisBounds.Bottom && this.IsCrossingLabel(vertical, nearSide))
                            {
                                labelVisibility = false;
                            }

                            // A NaN or infinite pixel, such as a non-positive value on a log axis,
                            // suppresses the grid line and the label.
                            if (!DataUtils.IsValid(yc))
                            {
                                showgrid = labelVisibility = false;
                            }

                            if (showgrid)
                            {
                                engine.SetStroke(majorGridStyle.Stroke);
                                engine.SetStrokeThickness(majorGridStyle.StrokeThickness);
                                engine.SetStrokePattern(majorGridStyle.StrokePattern);
                                engine.DrawLine(plotBounds.Left, yc, plotBounds.Right, yc);
                            }

                            // Resets the stroke to the axis style after a possibly dashed grid
                            // line.
                            engine.SetStrokePattern(null);
                            engine.SetStroke(s1.Stroke);
                            engine.SetStrokeThickness(s1.StrokeThickness);

                            if (nearSide)
                            {
                                if (tm != TickMark.None)
                                {
                                    engine.DrawLine(axisBounds.Right - t1, yc, axisBounds.Right - t2, yc);
                                }
                                if (labelVisibility)
                                {
                                    engine.SetFill(s0.Stroke);
                                    // The label sits 4 pixels beyond the tick's outer end, moved
                                    // one label width per staggered row and by the caller's
                                    // offset.
                                    var p = new _Point(axisBounds.Right - t2 - 4 - layer * AnnoSize.Width - offset, yc);
                                    // Angles strictly between 0 and ±90 use far horizontal
                                    // alignment at the point. Exactly ±90 use centre horizontal
                                    // alignment with far or near vertical alignment.
                                    if (angle > 0)
                                    {
                                        if (angle == 90)
                                        {
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Center, ContentAlignment.Far, p, angle, null);
                                        }
                                        else
                                        {
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Far, ContentAlignment.Center, p, angle, null);
                                        }
                                    }
                                    else if (angle < 0)
                                    {
                                        if (angle == -90)
                                        {
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Center, ContentAlignment.Near, p, angle, null);
                                        }
                                        else
                                        {
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Far, ContentAlignment.Center, p, angle, null);
                                        }
                                    }
                                    else
                                    {
                                        // Unrotated labels are far-aligned against the point and
                                        // aligned vertically by LabelAlignment.
                                        this.DrawMeasuredLabel(engine, t, str, p, ContentAlignment.Far, ha, fullstr);
                                    }
                                }
                            }
                            else
                            {
                                if (tm != TickMark.None)
                                {
                                    engine.DrawLine(axisBounds.Left + t1, yc, axisBounds.Left + t2, yc);
                                }
                                if (labelVisibility)
                                {
                                    engine.SetFill(s0.Stroke);
                                    // Far-side mirror: the point is right of the axis line and
                                    // labels extend away from it.
                                    var p = new _Point(axisBounds.Left + t2 + 4 + layer * AnnoSize.Width + offset, yc);
                                    if (angle > 0)
                                    {
                                        if (angle == 90)
                                        {
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Center, ContentAlignment.Near, p, angle, null);
                                        }
                                        else
                                        {
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Near, ContentAlignment.Center, p, angle, null);
                                        }
                                    }
                                    else if (angle < 0)
                                    {
                                        if (angle == -90)
                                        {
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Center, ContentAlignment.Far, p, angle, null);
                                        }
                                        else
                                        {
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Near, ContentAlignment.Center, p, angle, null);
                                        }
                                    }
                                    else
                                    {
                                        // Unrotated far-side labels are near-aligned against the
                                        // point.
                                        this.DrawMeasuredLabel(engine, t, str, p, ContentAlignment.Near, ha, fullstr);
                                    }
                                }
                            }
                        }
                        else
                        {
                            double xc = Convert(t);
                            if (!DataUtils.IsValid(xc))
                            {
                                showgrid = labelVisibility = false;
                            }
                            // The leftmost label is dropped when the crossing Y axis already shows
                            // its minimum label there.
                            if (xc == axisBounds.Left && this.IsCrossingLabel(vertical, nearSide))
                            {
                                labelVisibility = false;
                            }

                            if (showgrid)
                            {
                                engine.SetStroke(majorGridStyle.Stroke);
                                engine.SetStrokeThickness(majorGridStyle.StrokeThickness);
                                engine.SetStrokePattern(majorGridStyle.StrokePattern);

                                engine.DrawLine(xc, plotBounds.Top, xc, plotBounds.Bottom);
                            }

                            engine.SetStrokePattern(null);
                            engine.SetStroke(s1.Stroke);
                            engine.SetStrokeThickness(s1.StrokeThickness);

                            if (nearSide)
                            {
                                // Near-side horizontal ticks follow their labels: a tick is drawn
                                // only when its label was drawn. Hidden, skipped or switched-off
                                // labels therefore lose their ticks as well.
                                bool isLabelAvailable = false;
                                if (labelVisibility)
                                {
                                    engine.SetFill(s0.Stroke);
                                    // Labels start at the tick's outer end, shifted one label
                                    // height per staggered row and by the caller's offset.
                                    var p = new _Point(xc, axisBounds.Top + t2 + layer * AnnoSize.Height + offset);
                                    if (angle != 0)
                                    {
                                        isLabelAvailable = this.RenderRotatedLabel(engine, str, p, angle, nearSide);
                                    }
                                    else
                                    {
                                        isLabelAvailable = this.DrawMeasuredLabel(engine, t, str, p, ha, ContentAlignment.Near, fullstr);
                                    }
                                }

                                // Major ticks are left out while grouped labels are drawn; the
                                // group rows draw their own separators.
                                if ((AxisGroupedLabels == null || !AxisGroupedLabels.Any())
                                    && tm != TickMark.None && isLabelAvailable != false)
                                {
                                    xc = Convert(t);
                                    engine.DrawLine(xc, axisBounds.Top + t1 + offset, xc, axisBounds.Top + t2 + offset);
                                }
                            }
                            else
                            {
                                // Far-side horizontal ticks are drawn whether or not the label
                                // was.
                                if (labelVisibility)
                                {
                                    engine.SetFill(s0.Stroke);
                                    var p = new _Point(xc, axisBounds.Bottom - t2 - layer * AnnoSize.Height - offset);
                                    if (angle != 0)
                                    {
                                        this.RenderRotatedLabel(engine, str, p, angle, nearSide);
                                    }
                                    else
                                    {
                                        this.DrawMeasuredLabel(engine, t, str, p, ha, ContentAlignment.Far, fullstr);
                                    }
                                }

                                if (AxisGroupedLabels == null || !AxisGroupedLabels.Any())
                                {
                                    if (tm != TickMark.None)
                                    {
                                        xc = Convert(t);
                                        engine.DrawLine(xc, axisBounds.Bottom - t1 - offset, xc, axisBounds.Bottom - t2 - offset);
                                    }
                                }
                            }
                        }
                    }
                }

                // Minor ticks and the minor grid come after the major ones and are derived from
                // the major tick list.
                this.RenderMinorTicks(engine, ticks, vertical, nearSide);


                if (AxisGroupedLabels != null && AxisGroupedLabels.Any())
                {
                    DrawAxisGroupItems(engine);
                }
                else if (sourceAxis.GroupProvider != null)
                {
                    DrawAxisRangeItems(engine);
                }
            }

            // Axis line and title are drawn last, over gridlines and ticks, and also when the
            // range was NaN.
            this.RenderAxisLine(engine, s0, vertical, nearSide, offset);
            if (custom != null)
            {
                custom.OnRendered(engine);
            }
        }

        /// <summary>
        /// Minor work happens only when a minor grid or minor tick marks are requested. Linear and
        /// date axes derive minor ticks from the major ones. Log axes need a positive MinorUnit;
        /// they get their own generated ticks, minus those equal to a major tick or at or below the
        /// lower limit. A log axis without such a unit draws no minor ticks.
        /// </summary>
        private void RenderMinorTicks(IRenderEngine engine, List<double> majorTicks, bool vertical, bool nearSide)
        {
            if (sourceAxis.MinorGrid || sourceAxis.MinorTickMarks != TickMark.None)
            {
                if (double.IsNaN(sourceAxis.LogBase))
                {
                    this.CalculateMinorTicks(engine, majorTicks, vertical, nearSide, false);
                }
                else if (sourceAxis.MinorUnit > 0)
                {
                    List<double> ticks = new List<double>();
                    // Passing null labels also makes AddLimitLabels return at once, so no limit
                    // ticks are added.
                    this.GenerateLogLabels(rangeMin, rangeMax, sourceAxis.MinorUnit, ticks, null, false);
                    var newTicks = new List<double>();
                    for (int i = 0; i < ticks.Count; i++)
                    {
                        var t = ticks[i];
                        if (majorTicks.IndexOf(t) == -1 && t > rangeMin)
                        {
                            newTicks.Add(t);
                        }
                    }
                    this.DrawMinorTicks(engine, newTicks, vertical, nearSide);
                }
            }
        }

        /// <summary>
        /// Draws the axis line on the band edge where ticks start, shifted by offset, then the
        /// title centred on the opposite edge. Vertical titles default to 90 degrees on the near
        /// side and -90 on the far side. Horizontal titles default to unrotated text anchored to
        /// the band's outer edge. Placement uses titleSize from GetHeight.
        /// </summary>
        private void RenderAxisLine(IRenderEngine engine, _Style s0, bool vertical, bool nearSide, double offset = 0)
        {
            engine.SetStroke(s0.Stroke);
            engine.SetStrokeThickness(s0.StrokeThickness);
            engine.SetStrokePattern(s0.StrokePattern);

            // draw the axis line
            if (vertical)
            {
                if (nearSide)
                {
                    if (sourceAxis.AxisLine) engine.DrawLine(axisBounds.Right - offset, axisBounds.Top, axisBounds.Right - offset, axisBounds.Bottom);
                    if (!string.IsNullOrEmpty(sourceAxis.Title))
                    {
                        // The title centre sits half a title height inside the band's outer edge,
                        // halfway along the axis.
                        _Point p = new _Point(axisBounds.Left + titleSize.Height * 0.5, axisBounds.Top + 0.5 * axisBounds.Height);
                        var s1 = ((IStyleProvider)sourceAxis).GetStyle("Title");
                        var ang = ActualTitleAngle;
                        ang = double.IsNaN(ang) ? 90.0 : ang;
                        engine.SetFill(s1.Stroke);
                        engine.SetFont(s1.Font);
                        if (s1.VerticalText)
                        {
                            RenderUtils.RenderText(engine, sourceAxis.Title, p, ContentAlignment.Center, ContentAlignment.Center, true);
                        }
                        else
                        {
                            RenderUtils.RenderRotatedText(engine, sourceAxis.Title, p, ContentAlignment.Center, ContentAlignment.Center, p, ang);
                        }
                    }
                }
                else
                {
                    if (sourceAxis.AxisLine) engine.DrawLine(axisBounds.Left + offset, axisBounds.Top, axisBounds.Left + offset, axisBounds.Bottom);
                    if (!string.IsNullOrEmpty(sourceAxis.Title))
                    {
                        _Point p = new _Point(axisBounds.Right - titleSize.Height * 0.5, axisBounds.Top + 0.5 * axisBounds.Height);
                        var s1 = ((IStyleProvider)sourceAxis).GetStyle("Title");
                        var ang = ActualTitleAngle;
                        ang = double.IsNaN(ang) ? -90.0 : ang;
                        engine.SetFill(s1.Stroke);
                        engine.SetFont(s1.Font);
                        if (s1.VerticalText)
                        {
                            RenderUtils.RenderText(engine, sourceAxis.Title, p, ContentAlignment.Center, ContentAlignment.Center, true);
                        }
                        else
                        {
                            RenderUtils.RenderRotatedText(engine, sourceAxis.Title, p, ContentAlignment.Center, ContentAlignment.Center, p, ang);
                        }
                    }
                }
            }
            else
            {
                if (nearSide)
                {
                    if (sourceAxis.AxisLine) engine.DrawLine(axisBounds.Left, axisBounds.Top + offset, axisBounds.Right, axisBounds.Top + offset);
                    if (!string.IsNullOrEmpty(sourceAxis.Title))
                    {
                        var s1 = ((IStyleProvider)sourceAxis).GetStyle("Title");
                        var ang = ActualTitleAngle;
                        engine.SetFill(s1.Stroke);
                        engine.SetFont(s1.Font);
                        if (double.IsNaN(ang) || s1.VerticalText)
                        {
                            // Without an angle, the title is centred along the band and
                            // far-aligned vertically at its bottom edge.
                            RenderUtils.RenderText(engine, sourceAxis.Title, new _Point(axisBounds.Left + 0.5 * axisBounds.Width, axisBounds.Bottom), ContentAlignment.Center, ContentAlignment.Far, s1.VerticalText);
                        }
                        else
                        {
                            // Rotated titles are centred half a title height above the bottom
                            // edge.
                            _Point p = new _Point(axisBounds.Left + axisBounds.Width * 0.5, axisBounds.Bottom - 0.5 * titleSize.Height);
                            RenderUtils.RenderRotatedText(engine, sourceAxis.Title, p, ContentAlignment.Center, ContentAlignment.Center, p, ang);
                        }
                    }
                }
                else
                {
                    if (sourceAxis.AxisLine) engine.DrawLine(axisBounds.Left, axisBounds.Bottom - offset, axisBounds.Right, axisBounds.Bottom - offset);
                    if (!string.IsNullOrEmpty(sourceAxis.Title))
                    {
                        var s1 = ((IStyleProvider)sourceAxis).GetStyle("Title");
                        var ang = ActualTitleAngle;
                        engine.SetFill(s1.Stroke);
                        engine.SetFont(s1.Font);
                        if (double.IsNaN(ang) || s1.VerticalText)
                        {
                            RenderUtils.RenderText(engine, sourceAxis.Title, new _Point(axisBounds.Left + 0.5 * axisBounds.Width, axisBounds.Top), ContentAlignment.Center, ContentAlignment.Near, s1.VerticalText);
                        }
                        else
                        {
                            _Point p = new _Point(axisBounds.Left + axisBounds.Width * 0.5, axisBounds.Top + 0.5 * titleSize.Height);
                            RenderUtils.RenderRotatedText(engine, sourceAxis.Title, p, ContentAlignment.Center, ContentAlignment.Center, p, ang);
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Draws the rows of AxisGroupedLabels. It applies the group style merged with the axis
        /// style and decides which level to start at and at what offset. It adds expand/collapse
        /// markers according to the visibility level, then draws each range's label and separators
        /// in the chosen separator style. Rows are stacked outward from the axis edge by their
        /// levelHeights entries.
        /// </summary>
        private void DrawAxisGroupItems(IRenderEngine engine)
        {
            var axis = sourceAxis;
            object brush = null;
            // Cleared before the early return below, so an axis without grouped labels reports no
            // markers.
            indicatorBounds.Clear();

            if (axis != null)
            {
                var strokeGroup = axis.GetGroupStyle();
                var s1 = ((IStyleProvider)sourceAxis).GetStyle(null);
                if (strokeGroup != null)
                {
                    strokeGroup = strokeGroup.Combine(s1);
                    engine.SetFill(strokeGroup.Stroke);
                    engine.SetStroke(strokeGroup.Stroke);
                    engine.SetFont(strokeGroup.Font);
                    engine.SetStrokeThickness(strokeGroup.StrokeThickness);
                    engine.SetStrokePattern(strokeGroup.StrokePattern);
                    // Kept so the collapse markers can reuse the group colour.
                    brush = strokeGroup.Stroke;
                }
            }

            if (AxisGroupedLabels == null || !AxisGroupedLabels.Any())
            {
                return;
            }

            bool isBar = this.ChartType.GetValueOrDefault() == C1.Chart.ChartType.Bar;
            // The three values share one condition. For unrotated, non-bar charts it holds unless
            // the separator is Grid or Vertical; for rotated or bar charts it holds unless the
            // separator is Grid or Horizontal. When it holds, the first level, already drawn as
            // ordinary labels, is skipped, and drawing starts one base row out. Otherwise level 0
            // is drawn from offset 0.
            int firstLevel = (axis.Chart.IsRotated() || isBar ||
                       axis.GroupSeparator != AxisGroupSeparator.Grid && axis.GroupSeparator != AxisGroupSeparator.Vertical) && (!axis.Chart.IsRotated() && !isBar ||
                       axis.GroupSeparator != AxisGroupSeparator.Grid && axis.GroupSeparator != AxisGroupSeparator.Horizontal)
                ? 1
                : 0;
            var levels = AxisGroupedLabels.Skip(firstLevel);
            int lineOffset = (axis.Chart.IsRotated() || isBar ||
                              axis.GroupSeparator != AxisGroupSeparator.Grid && axis.GroupSeparator != AxisGroupSeparator.Vertical) && (!axis.Chart.IsRotated() && !isBar ||
                              axis.GroupSeparator != AxisGroupSeparator.Grid && axis.GroupSeparator != AxisGroupSeparator.Horizontal)
                ? levelHeights[0]
                : 0;
            int groupIndex = (axis.Chart.IsRotated() || isBar ||
                              axis.GroupSeparator != AxisGroupSeparator.Grid && axis.GroupSeparator != AxisGroupSeparator.Vertical) && (!axis.Chart.IsRotated() && !isBar ||
                              axis.GroupSeparator != AxisGroupSeparator.Grid && axis.GroupSeparator != AxisGroupSeparator.Horizontal)
                ? 1
                : 0;

            var groupVisibilityLevel = axis.GroupVisibilityLevel;
            int visLevelCounter = 0;
            // main rendering loop
            foreach (var labelMetaPair in levels)
            {
                // Height of the row now being drawn, taken from levelHeights by groupIndex.
                var height = levelHeights[groupIndex];
                visLevelCounter++;
                // true draws a "+" marker, false a "−" marker, null none. With level 3 and four
                // visited levels, level 3 gets "+" and level 4 "−". With -2, level 1 gets "−",
                // level 2 "+", and the rest none.
                bool? flippedSign = null;
                if (groupVisibilityLevel > 0 && visLevelCounter > 1 && visLevelCounter >= groupVisibilityLevel)
                {
                    flippedSign = visLevelCounter == groupVisibilityLevel;
                }
                else if (groupVisibilityLevel < 0)
                {
                    int count = levels.Count();
                    if (visLevelCounter < count && visLevelCounter <= -groupVisibilityLevel)
                    {
                        flippedSign = visLevelCounter == -groupVisibilityLevel;
                    }
                }

                if (flippedSign == null)
                {
                    // A null entry keeps marker indexes aligned with levels for HitTest.
                    indicatorBounds.Add(null);
                }
                else
                {
                    this.DrawIndicatorForClipping(engine, axis, lineOffset, height, flippedSign.Value, brush);
                }

                // Use the indicator for group dropping so that the first items from nested lower level groups are not cut off
                if ((groupVisibilityLevel > 0 && visLevelCounter < groupVisibilityLevel)
                    || (groupVisibilityLevel < 0 && -visLevelCounter < groupVisibilityLevel) )
                {
                    // Hidden levels advance the level index but not lineOffset, so the next
                    // visible row takes their place.
                    groupIndex++;
                    continue;
                }

                foreach (var metaPair in labelMetaPair)
                {
                    double min;
                    double max;

                    // Ranges are widened by half a unit on each side, so 2 to 4 becomes 1.5 to
                    // 4.5. This is skipped for Horizontal separators on unrotated, non-bar charts
                    // and for Vertical ones on rotated or bar charts.
                    if ((axis.Chart.IsRotated() || isBar ||
                         axis.GroupSeparator != AxisGroupSeparator.Horizontal) && (!axis.Chart.IsRotated() && !isBar ||
                         axis.GroupSeparator != AxisGroupSeparator.Vertical))
                    {
                        min = metaPair.Min - 0.5;
                    }
                    else
                    {
                        min = metaPair.Min;
                    }
                    if ((axis.Chart.IsRotated() || isBar ||
                         axis.GroupSeparator != AxisGroupSeparator.Horizontal) && (!axis.Chart.IsRotated() && !isBar ||
                         axis.GroupSeparator != AxisGroupSeparator.Vertical))
                    {
                        max = metaPair.Max + 0.5;
                    }
                    else
                    {
                        max = metaPair.Max;
                    }

                    // The start separator is drawn only when the range starts at or above the
                    // current minimum. The end separator is drawn only for the level's last range,
                    // and only when it ends at or below the maximum.
                    bool isFirst = min >= ActualMin;
                    bool isLast = metaPair == labelMetaPair.LastOrDefault() && max <= ActualMax;

                    // The line and grid variants hide the text when groupIndex is 0; DrawAxisLabel
                    // and the vertical-line variant follow axis.Labels alone.
                    switch (axis.GroupSeparator)
                    {
                        case AxisGroupSeparator.None:
                            DrawAxisLabel(engine, axis, lineOffset, height, min, max, metaPair, axis.Labels);
                            break;

                        case AxisGroupSeparator.Vertical:
                            if (axis.Chart.IsRotated() || isBar)
                            {
                                DrawAxisLabelLineVertical(engine, axis, lineOffset, height, min, max, metaPair, axis.Labels);
                            }
                            else
                            {
                                DrawAxisLabelLine(engine, axis, lineOffset, height, min, max, metaPair, isFirst, isLast, axis.Labels && groupIndex != 0);
                            }
                            break;

                        case AxisGroupSeparator.Horizontal:
                            if (axis.Chart.IsRotated() || isBar)
                            {
                                DrawAxisLabelLine(engine, axis, lineOffset, height, min, max, metaPair, isFirst, isLast, axis.Labels && groupIndex != 0);
                            }
                            else
                            {
                                DrawAxisLabelLineVertical(engine, axis, lineOffset, height, min, max, metaPair, axis.Labels);
                            }
                            break;

                        case AxisGroupSeparator.Grid:
                            DrawAxisLabelGrid(engine, axis, lineOffset, height, min, max, metaPair, isFirst, isLast, axis.Labels && groupIndex != 0);
                            break;
                    }
                }
                lineOffset += levelHeights[groupIndex];
                groupIndex++;
            }
        }

        /// <summary>
        /// Draws a round marker holding a minus, or a plus when flippedSign is true, beside the
        /// axis start: left of an X axis or above a Y axis, centred on the row between lineOffset
        /// and lineOffset + height. The marker is a square 0.9 times the larger side of the
        /// measured sign, with its strokes inset 3 pixels and a fill at opacity 0.1. Its rectangle
        /// is appended to indicatorBounds for HitTest.
        /// </summary>
        private void DrawIndicatorForClipping(IRenderEngine engine, IAxis axis, int lineOffset, int height, bool flippedSign, object strokeObj)
        {
            var plus = flippedSign ? "+" : "-";
            var size = engine.MeasureString(plus);
            size.Height = size.Width = (0.9 * Math.Max(size.Height, size.Width));
            _Rect markerBounds = new _Rect();
            if (axis.AxisType == AxisType.X)
            {
                // Top axes count rows upward from the band's bottom edge; the others count
                // downward from its top.
                double v3 = axis.Position == Position.Top ? axisBounds.Bottom - lineOffset - (height + size.Height) / 2 : axisBounds.Top + lineOffset + (height - size.Height) / 2;
                markerBounds = new _Rect(axis.Rect.Left - size.Width - 4, v3, size.Width, size.Height);
            }
            else
            {
                double v3 = axis.Position == Position.Right ? axisBounds.Right - lineOffset - (height + size.Width) / 2 : axisBounds.Left + lineOffset + (height - size.Width) / 2;
                markerBounds = new _Rect(v3, axis.Rect.Top - size.Height - 3, size.Width, size.Height);
            }
            int borderWidth = 3;
            if (flippedSign)
            {
                engine.DrawLine(markerBounds.Left + markerBounds.Width / 2, markerBounds.Top + borderWidth, markerBounds.Left + markerBounds.Width / 2, markerBounds.Bottom - borderWidth);
            }
            engine.DrawLine(markerBounds.Left + borderWidth, markerBounds.Top + markerBounds.Height / 2, markerBounds.Right - borderWidth, markerBounds.Top + markerBounds.Height / 2);

            engine.SetFill(engine.SetOpacity(strokeObj, 0.1));
            engine.DrawEllipse(markerBounds.Left + markerBounds.Width / 2, markerBounds.Top + markerBounds.Height / 2, markerBounds.Width / 2, markerBounds.Height / 2);
            // Restores the full brush after the translucent marker fill.
            engine.SetFill(strokeObj);

            indicatorBounds.Add(markerBounds);
        }

        /// <summary>
        /// Draws GroupProvider levels, starting one base row out. It draws optional headers, then
        /// asks the provider for each level's ranges over groupRange, clamps each range to the
        /// visible limits, shortens multi-line names that do not fit, and draws each range in the
        /// axis separator style. Markers and hidden levels follow the same rules as the
        /// grouped-label path, using provider level numbers. It depends on levelHeights and
        /// groupRange from the last GetHeight.
        /// </summary>
        private void DrawAxisRangeItems(IRenderEngine engine)
        {
            var axis = sourceAxis;
            engine.SetClipRect(null);
            int lineOffset = levelHeights[0];
            object brush = null;
            object font = null;
            axis.GroupProvider.GetLevels(groupRange);
            indicatorBounds.Clear();

            // get axis group brush and thickness
            if (axis != null)
            {
                var strokeGroup = axis.GetGroupStyle();
                var s1 = ((IStyleProvider)sourceAxis).GetStyle(null);
                if (strokeGroup != null)
                {
                    strokeGroup = strokeGroup.Combine(s1);
                    engine.SetFill(strokeGroup.Stroke);
                    engine.SetStroke(strokeGroup.Stroke);
                    engine.SetFont(strokeGroup.Font);
                    engine.SetStrokeThickness(strokeGroup.StrokeThickness);
                    engine.SetStrokePattern(strokeGroup.StrokePattern);
                    brush = strokeGroup.Stroke;
                    font = strokeGroup.Font;
                }
            }

            // Render Group Headers
            var headerProvider = axis.GroupProvider as IAxisGroupHeaderProvider;
            if (headerProvider != null)
            {
                // The level-0 header labels the base row. The header routine changes fill and
                // font, so both are restored afterwards.
                DrawAxisGroupHeader(engine, headerProvider.GetHeader(0), 0, levelHeights[0]);

                // Get back original brush
                engine.SetFill(brush);
                engine.SetFont(font);
            }

            int groupVisibilityLevel = axis.GroupVisibilityLevel;
            for (int lvl = 1; lvl < levelHeights.Length && groupRange != null; lvl++)
            {
                int height = levelHeights[lvl];
                var l = axis.GroupProvider.GetRanges(groupRange, lvl);
                // A level with no ranges records a null marker and leaves lineOffset unchanged.
                if (l == null || !l.Any())
                {
                    indicatorBounds.Add(null);  // Still, get null brush for the upper level group items
                    continue;
                }
                
                if (headerProvider != null)
                {
                    DrawAxisGroupHeader(engine, headerProvider.GetHeader(lvl), lineOffset, levelHeights[lvl]);

                    // Get back original brush
                    engine.SetFill(brush);
                    engine.SetFont(font);
                }

                bool? flippedSign = null;
                // Same marker rule as for grouped labels, with the provider level in place of the
                // counter: the level equal to the visibility level gets "+", and the others in the
                // marked set get "−".
                if (groupVisibilityLevel > 0 && lvl > 1 && lvl >= groupVisibilityLevel)
                {
                    flippedSign = lvl == groupVisibilityLevel;
                }
                else if (groupVisibilityLevel < 0)
                {
                    int lvls = axis.GroupProvider.GetLevels(groupRange);
                    if (lvl < lvls && lvl <= -groupVisibilityLevel)
                    {
                        flippedSign = lvl == -groupVisibilityLevel;
                    }
                }

                if (flippedSign == null)
                {
                    indicatorBounds.Add(null);
                }
                else
                {
                    this.DrawIndicatorForClipping(engine, axis, lineOffset, height, flippedSign.Value, brush);
                }

                // Hidden levels keep their marker but skip drawing and leave lineOffset unchanged.
                if (groupVisibilityLevel > 0 && lvl < groupVisibilityLevel
                    || groupVisibilityLevel < 0 && -lvl < groupVisibilityLevel)
                {
                    continue;
                }

                foreach (var r in l)
                {
                    var min = r.Min;
                    var max = r.Max;
                    var labelMetaPair = new DoubleRange(r.Name, min, max);
                    labelMetaPair.FullName = (r as DoubleRange)?.FullName;

                    // The range is clipped to the visible limits; min2 and max2 are then mapped to
                    // pixels.
                    double min2 = Math.Max(ActualMin, labelMetaPair.Min);
                    double max2 = Math.Min(ActualMax, labelMetaPair.Max);

                    bool isFirst = true;
                    // Every range counts as first, so each one draws its leading separator; only
                    // the level's last range gets a trailing separator.
                    bool isLast = r.Equals(l.LastOrDefault());

                    double x0 = Convert(min2);
                    double x1 = Convert(max2);

                    double distScreen = Math.Abs(x0 - x1);
                    var size = engine.MeasureString(labelMetaPair.Name);

                    // General label data truncation
                    if (size.Height > distScreen)
                    {
                        // When the label is taller than its range on screen, only the first line
                        // is kept: "North\r\nRegion" in a 10-pixel span becomes "North".
                        var iter = labelMetaPair.Name.Split(new char[] { '\r', '\n' });
                        if (iter != null && iter.Length > 1)
                        {
                            labelMetaPair.Name = iter[0];
                            size = engine.MeasureString(labelMetaPair.Name);
                        }
                    }

                    switch (axis.GroupSeparator)
                    {
                        case AxisGroupSeparator.None:
                            this.DrawAxisLabel(engine, axis, lineOffset, height, min2, max2, labelMetaPair, axis.Labels);
                            break;

                        case AxisGroupSeparator.Vertical:
                            if (axis.AxisType == AxisType.Y)
                            {
                                DrawAxisLabelLine2(engine, axis, lineOffset, height, min2, max2, labelMetaPair, isFirst, isLast, axis.Labels);
                            }
                            else
                            {
                                // The X label here is drawn only when its range on screen is at
                                // least as wide as the text; the Y cases below compare against the
                                // text height.
                                DrawAxisLabelLine(engine, axis, lineOffset, height, min2, max2, labelMetaPair, isFirst, isLast, axis.Labels && Math.Abs(x1 - x0) >= size.Width);
                            }
                            break;

                        case AxisGroupSeparator.Horizontal:
                            if (axis.AxisType == AxisType.Y)
                            {
                                this.DrawAxisLabelLine(engine, axis, lineOffset, height, min2, max2, labelMetaPair, isFirst, isLast,
                                    axis.Labels && Math.Abs(x1 - x0) >= size.Height);
                            }
                            else
                            {
                                DrawAxisLabelLine2(engine, axis, lineOffset, height, min2, max2, labelMetaPair, isFirst, isLast, axis.Labels);
                            }
                            break;

                        case AxisGroupSeparator.Grid:
                            // The Grid style draws a line along the row's inner edge between the
                            // range ends, then the boxed label.
                            switch (GetGroupPosition(axis))
                            {
                                case Position.Left:
                                    engine.DrawLine(axisBounds.Right - lineOffset, x0, axisBounds.Right - lineOffset, x1);
                                    break;

                                case Position.Right:
                                    engine.DrawLine(axisBounds.Left + lineOffset, x0, axisBounds.Left + lineOffset, x1);
                                    break;

                                case Position.Top:
                                    engine.DrawLine(x0, axisBounds.Bottom - lineOffset, x1, axisBounds.Bottom - lineOffset);
                                    break;

                                case Position.Bottom:
                                    engine.DrawLine(x0, axisBounds.Top + lineOffset, x1, axisBounds.Top + lineOffset);
                                    break;
                            }

                            if (axis.AxisType == AxisType.Y)
                            {
                                DrawAxisLabelGrid(engine, axis, lineOffset, height, min2, max2, labelMetaPair, isFirst, isLast, axis.Labels && Math.Abs(x1 - x0) >= size.Height);
                            }
                            else
                            {
                                DrawAxisLabelGrid(engine, axis, lineOffset, height, min2, max2, labelMetaPair, isFirst, isLast, axis.Labels && Math.Abs(x1 - x0) >= size.Width);
                            }
                            break;
                    }
                }
                lineOffset += height;
            }
            engine.SetClipRect(null);
        }

        /// <summary>
        /// Largest header text size over one header per levelHeights entry, measured in the title
        /// font; zero when the provider has no headers. levelHeights must already be sized.
        /// </summary>
        private _Size GetGroupMaxSize(IRenderEngine engine)
        {
            _Size maxSize = new _Size();

            var headerProvider = sourceAxis.GroupProvider as IAxisGroupHeaderProvider;
            if (headerProvider != null)
            {
                var s1 = ((IStyleProvider)sourceAxis).GetStyle("Title");  // Use Title style, header text has no own style
                engine.SetFont(s1.Font);

                for (int i = 0; i < levelHeights.Length; i++)
                {
                    var groupSize = engine.MeasureString(headerProvider.GetHeader(i));
                    maxSize.Width = Math.Max(maxSize.Width, groupSize.Width);
                    maxSize.Height = Math.Max(maxSize.Height, groupSize.Height);
                }
            }

            return maxSize;
        }

        /// <summary>
        /// Draws one group header at the axis start, aligned to the row that begins headerOffset
        /// from the axis edge. Left and right headers are shortened with an end ellipsis to
        /// headerMaxSize; top and bottom ones are not. With a Grid separator a frame is drawn
        /// around the header cell, and a shortened header is recorded for HitTestLabels.
        /// </summary>
        private void DrawAxisGroupHeader(IRenderEngine engine, string headerText, double headerOffset, double headerMaxSize)
        {
            var axisRect = AxisRect;
            _Rect? bounds = null;

            // Uses GetActualPosition, which maps Auto to Bottom for X axes even on bar charts,
            // unlike GetGroupPosition.
            var position = GetActualPosition();
            double left = 0;
            double top = 0;
            string fullText = headerText;
            bool isRendered = sourceAxis.GroupSeparator == AxisGroupSeparator.Grid;
            
            // Get axis header style
            var s1 = ((IStyleProvider)sourceAxis).GetStyle("Title");  // Use Title style, header text has no own style
            engine.SetFill(s1.Stroke);
            engine.SetFont(s1.Font);

            switch (position)
            {
                case Position.Left:
                    if (engine.MeasureString(headerText).Width > headerMaxSize)
                    {
                        headerText = RenderUtils.Compact(engine, headerText, headerMaxSize, EllipsisFormat.End);
                    }
                    left = axisRect.Right - headerOffset;
                    top = axisRect.Top;
                    // Anchored with far alignment on both axes at the row edge and the axis top.
                    bounds = RenderUtils.RenderText(engine, headerText, new _Point(left, top), ContentAlignment.Far, ContentAlignment.Far, null, null, null, false);

                    if (isRendered)
                    {
                        engine.SetFill(null);
                        engine.DrawRect(left - headerMaxSize, top - headerSize.Height, headerMaxSize, headerSize.Height);
                    }
                    break;
                case Position.Right:
                    if (engine.MeasureString(headerText).Width > headerMaxSize)
                    {
                        headerText = RenderUtils.Compact(engine, headerText, headerMaxSize, EllipsisFormat.End);
                    }
                    left = axisRect.Left + headerOffset;
                    top = axisRect.Top;
                    bounds = RenderUtils.RenderText(engine, headerText, new _Point(left, top), ContentAlignment.Near, ContentAlignment.Far, null, null, null, false);

                    if (isRendered)
                    {
                        engine.SetFill(null);
                        engine.DrawRect(left, top - headerSize.Height, headerMaxSize, headerSize.Height);
                    }
                    break;
                case Position.Bottom:
                    left = axisRect.Left;
                    top = axisRect.Top + headerOffset;
                    // Horizontal axes centre the header vertically on the row and far-align it
                    // against the axis start.
                    bounds = RenderUtils.RenderText(engine, headerText, new _Point(left, top + 0.5 * headerMaxSize), ContentAlignment.Far, ContentAlignment.Center, null, null, null, false);

                    if (isRendered)
                    {
                        engine.SetFill(null);
                        engine.DrawRect(left - headerSize.Width, top, headerSize.Width, headerMaxSize);
                    }
                    break;
                case Position.Top:
                    left = axisRect.Left;
                    top = axisRect.Bottom - headerOffset;
                    bounds = RenderUtils.RenderText(engine, headerText, new _Point(left, top - 0.5 * headerMaxSize), ContentAlignment.Far, ContentAlignment.Center, null, null, null, false);

                    if (isRendered)
                    {
                        engine.SetFill(null);
                        engine.DrawRect(left - headerSize.Width, top - headerMaxSize, headerSize.Width, headerMaxSize);
                    }
                    break;
            }

            if (!string.IsNullOrEmpty(fullText) && fullText != headerText && bounds.HasValue)
            {
                AddRectangle(fullText, bounds.Value);
            }
        }

        private Position GetActualPosition()
        {
            var position = sourceAxis.Position;
            if (position == Position.Auto)
            {
                // Auto resolves to Bottom for X axes and Left for Y axes.
                position = (sourceAxis.AxisType == AxisType.X ? Position.Bottom : Position.Left);
            }
            return position;
        }

        // Label alignment is different, based on where axis is located
        private Position GetGroupPosition(IAxis axis)
        {
            // Auto resolves to Left for Y axes and for bar charts, otherwise to Bottom.
            var position = axis.Position;
            if (position == Position.Auto)
            {
                position = (axis.AxisType == AxisType.Y || this.ChartType.GetValueOrDefault() == C1.Chart.ChartType.Bar)
                    ? Position.Left
                    : Position.Bottom;
            }
            return position;
        }

        /// <summary>
        /// Draws a group label without separator lines. The range is clipped to the visible limits
        /// and mapped to pixels, and GroupTitleAlignment picks the start, middle or end of that
        /// span. When the chosen end lies outside the view, the label moves by half its size. It is
        /// padded by half the stroke from the chosen end and centred across the row.
        /// </summary>
        private void DrawAxisLabel(IRenderEngine engine, IAxis axis, int offset, int height, double min, double max, DoubleRange labelMetaPair, bool isLabelAvailable = true)
        {
            double clipMin = Convert(Math.Max(ActualMin, min));
            double clipMax = Convert(Math.Min(ActualMax, max));
            var labelSize = engine.MeasureString(labelMetaPair.Name);
            bool isOutOfView = false;
            // isOutOfView marks the case where the edge the label is aligned to was cut off by the
            // visible limits.
            if (min < ActualMin &&
                (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Left))
                    || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom)))
                || (max > ActualMax)
                    && (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
                    || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Top))))
            {
                isOutOfView = true;
            }
            // X-Right and Y-Bottom move by plus half the label size, every other alignment by
            // minus half; only out-of-view labels move.
            double deltaPos = (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
                                || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom)))
                ? isOutOfView
                    ? ((axis.AxisType == AxisType.X) ? labelSize.Width : labelSize.Height) / 2d
                    : 0d
                : -(isOutOfView
                    ? ((axis.AxisType == AxisType.X) ? labelSize.Width : labelSize.Height) / 2d
                    : 0d);
            double startPos = clipMin + deltaPos;
            double endPos = clipMax + deltaPos;
            var axisStyle = axis.GetGroupStyle();
            double[] CoordsList = new double[3] { startPos, (startPos + endPos) / 2, endPos };
            // With a 1-pixel stroke, a 100-to-200 span and a 30-wide label, left alignment starts
            // at 100.5, centre at 135 and right at 169.5.
            double[] AlignsList = axis.AxisType == AxisType.X
                ? new double[3] { axisStyle.StrokeThickness / 2, -labelSize.Width / 2, -axisStyle.StrokeThickness / 2 - labelSize.Width }
                : new double[3] { -(axisStyle.StrokeThickness / 2) - labelSize.Height, -labelSize.Height / 2, axisStyle.StrokeThickness / 2 };
            int index = 1;
            if ((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Left))
            {
                index = 0;
            }
            else if ((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
            {
                index = 2;
            }
            if ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom))
            {
                index = 0;
            }
            else if ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Top))
            {
                index = 2;
            }
            double labelPos = CoordsList[index] + AlignsList[index];
            switch (GetGroupPosition(axis))
            {
                case Position.Left:
                    if (isLabelAvailable)
                    {
                        // Centred across the row: edge 80, offset 10, row 30 and label 20 give 80
                        // − 10 − 30 + 5 = 45.
                        DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(axisBounds.Right - offset - height + (height - labelSize.Width) / 2, labelPos), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;
                case Position.Right:
                    if (isLabelAvailable)
                    {
                        DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(axisBounds.Left + offset + (height - labelSize.Width) / 2, labelPos), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;
                case Position.Top:
                    if (isLabelAvailable)
                    {
                        DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(labelPos, axisBounds.Bottom - offset - height + (height - labelSize.Height) / 2), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;
                case Position.Bottom:
                    if (isLabelAvailable)
                    {
                        DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(labelPos, axisBounds.Top + offset + (height - labelSize.Height) / 2), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;
            }
        }

        /// <summary>
        /// Like DrawAxisLabel, with 2 more pixels of padding at the ends and lines across the row
        /// at the range ends, drawn only as isFirst and isLast allow. The end lines use the
        /// unclipped range, so they can lie beyond the visible limits.
        /// </summary>
        private void DrawAxisLabelLine(IRenderEngine engine, IAxis axis, int offset, int height, double min, double max, DoubleRange labelMetaPair, bool isFirst = true, bool isLast = true, bool isLabelAvailable = true)
        {
            double minValRange = Convert(min);
            double maxValRange = Convert(max);
            double minValWithMargin = Convert(Math.Max(ActualMin, min));
            double maxValWithMargin = Convert(Math.Min(ActualMax, max));
            var labelSize = engine.MeasureString(labelMetaPair.Name);
            bool isOutOfView = false;
            if (min < ActualMin &&
                (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Left))
                    || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom)))
                || (max > ActualMax)
                    && (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
                    || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Top))))
            {
                isOutOfView = true;
            }
            double deltaPos = (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
                || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom)))
                ? isOutOfView
                    ? ((axis.AxisType == AxisType.X) ? labelSize.Width : labelSize.Height) / 2d
                    : 0d
                : -(isOutOfView
                    ? ((axis.AxisType == AxisType.X) ? labelSize.Width : labelSize.Height) / 2d
                    : 0d);
            double startPos = minValWithMargin + deltaPos;
            double endPos = maxValWithMargin + deltaPos;
            var axisStyle = axis.GetGroupStyle();
            double[] CoordsList = new double[3] { startPos, (startPos + endPos) / 2, endPos };
            double[] AlignsList = axis.AxisType == AxisType.X
                ? new double[3] { axisStyle.StrokeThickness / 2 + 2, -labelSize.Width / 2, -axisStyle.StrokeThickness / 2 - labelSize.Width - 2 }
                : new double[3] { -axisStyle.StrokeThickness / 2 - labelSize.Height - 2, -labelSize.Height / 2, axisStyle.StrokeThickness / 2 + 2 };
            int index = 1;
            if ((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Left))
            {
                index = 0;
            }
            else if ((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
            {
                index = 2;
            }
            if ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom))
            {
                index = 0;
            }
            else if ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Top))
            {
                index = 2;
            }
            double labelPos = CoordsList[index] + AlignsList[index];
            switch (GetGroupPosition(axis))
            {
                case Position.Left:
                    if (isFirst)
                    {
                        engine.DrawLine(axisBounds.Right - offset, minValRange, axisBounds.Right - offset - height, minValRange);
                    }

                    if (isLast)
                    {
                        engine.DrawLine(axisBounds.Right - offset, maxValRange, axisBounds.Right - offset - height, maxValRange);
                    }

                    if (isLabelAvailable)
                    {
                        DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(axisBounds.Right - offset - height + (height - labelSize.Width) / 2, labelPos), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;

                case Position.Right:
                    if (isFirst)
                    {
                        engine.DrawLine(axisBounds.Left + offset, minValRange, axisBounds.Left + offset + height, minValRange);
                    }

                    if (isLast)
                    {
                        engine.DrawLine(axisBounds.Left + offset, maxValRange, axisBounds.Left + offset + height, maxValRange);
                    }

                    if (isLabelAvailable)
                    {
                        this.DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(axisBounds.Left + offset + (height - labelSize.Width) / 2, labelPos), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;

                case Position.Top:
                    if (isFirst)
                    {
                        engine.DrawLine(minValRange, axisBounds.Bottom - offset, minValRange, axisBounds.Bottom - offset - height);
                    }

                    if (isLast)
                    {
                        engine.DrawLine(maxValRange, axisBounds.Bottom - offset, maxValRange, axisBounds.Bottom - offset - height);
                    }

                    if (isLabelAvailable)
                    {
                        DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(labelPos, axisBounds.Bottom - offset - height + (height - labelSize.Height) / 2), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;

                case Position.Bottom:
                    if (isFirst)
                    {
                        engine.DrawLine(minValRange, axisBounds.Top + offset, minValRange, axisBounds.Top + offset + height);
                    }

                    if (isLast)
                    {
                        engine.DrawLine(maxValRange, axisBounds.Top + offset, maxValRange, axisBounds.Top + offset + height);
                    }

                    if (isLabelAvailable)
                    {
                        this.DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(labelPos, axisBounds.Top + offset + (height - labelSize.Height) / 2), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;
            }
        }

        /// <summary>
        /// Draws a line along the axis at the row's inner edge spanning the unclipped range, then
        /// the label placed as in DrawAxisLabel, without extra padding.
        /// </summary>
        private void DrawAxisLabelLineVertical(IRenderEngine engine, IAxis axis, int offset, int height, double min, double max, DoubleRange labelMetaPair, bool isLabelAvailable = true)
        {
            double minValRange = Convert(min);
            double maxValRange = Convert(max);
            double minValWithMargin = Convert(Math.Max(ActualMin, min));
            double maxValWithMargin = Convert(Math.Min(ActualMax, max));
            var size = engine.MeasureString(labelMetaPair.Name);
            bool isOutOfView = false;
            if (min < ActualMin &&
                (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Left))
                    || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom)))
                || (max > ActualMax)
                    && (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
                    || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Top))))
            {
                isOutOfView = true;
            }
            double deltaPos = (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
                || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom)))
                ? isOutOfView
                    ? ((axis.AxisType == AxisType.X) ? size.Width : size.Height) / 2d
                    : 0d
                : -(isOutOfView
                    ? ((axis.AxisType == AxisType.X) ? size.Width : size.Height) / 2d
                    : 0d);
            double startPos = minValWithMargin + deltaPos;
            double endPos = maxValWithMargin + deltaPos;
            var strokeGroup = axis.GetGroupStyle();
            double[] dListClipPoints = new double[3] { startPos, (startPos + endPos) / 2, endPos };
            double[] AlignsList = axis.AxisType == AxisType.X
                ? new [] { strokeGroup.StrokeThickness / 2, -size.Width / 2, -strokeGroup.StrokeThickness / 2 - size.Width }
                : new [] { -strokeGroup.StrokeThickness / 2 - size.Height, -size.Height / 2, strokeGroup.StrokeThickness / 2 };
            int index = 1;
            if ((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Left))
            {
                index = 0;
            }
            else if ((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
            {
                index = 2;
            }
            if ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom))
            {
                index = 0;
            }
            else if ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Top))
            {
                index = 2;
            }
            double labelPos = dListClipPoints[index] + AlignsList[index];
            switch (GetGroupPosition(axis))
            {
                case Position.Left:
                    engine.DrawLine(axisBounds.Right - offset, minValRange, axisBounds.Right - offset, maxValRange);

                    if (isLabelAvailable)
                    {
                        DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(axisBounds.Right - offset - height + (height - size.Width) / 2, labelPos), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;

                case Position.Right:
                    engine.DrawLine(axisBounds.Left + offset, minValRange, axisBounds.Left + offset, maxValRange);

                    if (isLabelAvailable)
                    {
                        this.DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(axisBounds.Left + offset + (height - size.Width) / 2, labelPos), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;

                case Position.Top:
                    engine.DrawLine(minValRange, axisBounds.Bottom - offset, maxValRange, axisBounds.Bottom - offset);

                    if (isLabelAvailable)
                    {
                        DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(labelPos, axisBounds.Bottom - offset - height + (height - size.Height) / 2), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;

                case Position.Bottom:
                    engine.DrawLine(minValRange, axisBounds.Top + offset, maxValRange, axisBounds.Top + offset);

                    if (isLabelAvailable)
                    {
                        this.DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(labelPos, axisBounds.Top + offset + (height - size.Height) / 2), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;
            }
        }

        /// <summary>
        /// Draws a line along the axis at the row's inner edge, with short end caps at the range
        /// ends as isFirst and isLast allow. No full text is passed, so when the label is trimmed
        /// DrawMeasuredLabel records the label text itself as the full text.
        /// </summary>
        private void DrawAxisLabelLine2(IRenderEngine engine, IAxis axis, int offset, int height, double min, double max, DoubleRange labelMetaPair, bool isFirst = true, bool isLast = true, bool isLabelAvailable = true)
        {
            double minValRange = Convert(min);
            double maxValRange = Convert(max);
            double minValWithMargin = Convert(Math.Max(ActualMin, min));
            double maxValWithMargin = Convert(Math.Min(ActualMax, max));
            var size = engine.MeasureString(labelMetaPair.Name);
            bool isOutOfView = false;
            if (min < ActualMin &&
                (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Left))
                    || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom)))
                || (max > ActualMax)
                    && (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
                    || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Top))))
            {
                isOutOfView = true;
            }
            double deltaPos = (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
                || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom)))
                ? isOutOfView
                    ? ((axis.AxisType == AxisType.X) ? size.Width : size.Height) / 2d
                    : 0d
                : -(isOutOfView
                    ? ((axis.AxisType == AxisType.X) ? size.Width : size.Height) / 2d
                    : 0d);
            double startPos = minValWithMargin + deltaPos;
            double endPos = maxValWithMargin + deltaPos;
            var strokeGroup = axis.GetGroupStyle();
            double[] dListClipPoints = new double[3] { startPos, (startPos + endPos) / 2, endPos };
            double[] AlignsList = axis.AxisType == AxisType.X
                ? new [] { strokeGroup.StrokeThickness / 2 + 2, -size.Width / 2, -strokeGroup.StrokeThickness / 2 - size.Width - 2 }
                : new [] { -strokeGroup.StrokeThickness / 2 - size.Height - 2, -size.Height / 2, strokeGroup.StrokeThickness / 2 + 2 };
            int index = 1;
            if ((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Left))
            {
                index = 0;
            }
            else if ((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
            {
                index = 2;
            }
            if ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom))
            {
                index = 0;
            }
            else if ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Top))
            {
                index = 2;
            }
            double labelPos = dListClipPoints[index] + AlignsList[index];
            // The caps use the axis tick length, not the row height.
            double axisHeight = sourceAxis.TickLength;
            switch (GetGroupPosition(axis))
            {
                case Position.Left:
                    engine.DrawLine(axisBounds.Right - offset, minValRange, axisBounds.Right - offset, maxValRange);
                    if (isFirst)
                    {
                        engine.DrawLine(axisBounds.Right - offset, minValRange, axisBounds.Right - offset - axisHeight, minValRange);
                    }

                    if (isLast)
                    {
                        engine.DrawLine(axisBounds.Right - offset, maxValRange, axisBounds.Right - offset - axisHeight, maxValRange);
                    }

                    if (isLabelAvailable)
                    {
                        DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(axisBounds.Right - offset - height + (height - size.Width) / 2, labelPos), ContentAlignment.Near, ContentAlignment.Near, null);
                    }
                    break;

                case Position.Right:
                    engine.DrawLine(axisBounds.Left + offset, minValRange, axisBounds.Left + offset, maxValRange);
                    if (isFirst)
                    {
                        engine.DrawLine(axisBounds.Left + offset, minValRange, axisBounds.Left + offset + axisHeight, minValRange);
                    }

                    if (isLast)
                    {
                        engine.DrawLine(axisBounds.Left + offset, maxValRange, axisBounds.Left + offset + axisHeight, maxValRange);
                    }

                    if (isLabelAvailable)
                    {
                        this.DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(axisBounds.Left + offset + (height - size.Width) / 2, labelPos), ContentAlignment.Near, ContentAlignment.Near, null);
                    }
                    break;

                case Position.Top:
                    engine.DrawLine(minValRange, axisBounds.Bottom - offset, maxValRange, axisBounds.Bottom - offset);
                    if (isFirst)
                    {
                        engine.DrawLine(minValRange, axisBounds.Bottom - offset, minValRange, axisBounds.Bottom - offset - axisHeight);
                    }

                    if (isLast)
                    {
                        engine.DrawLine(maxValRange, axisBounds.Bottom - offset, maxValRange, axisBounds.Bottom - offset - axisHeight);
                    }

                    if (isLabelAvailable)
                    {
                        DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(labelPos, axisBounds.Bottom - offset - height + (height - size.Height) / 2), ContentAlignment.Near, ContentAlignment.Near, null);
                    }
                    break;

                case Position.Bottom:
                    engine.DrawLine(minValRange, axisBounds.Top + offset, maxValRange, axisBounds.Top + offset);
                    if (isFirst)
                    {
                        engine.DrawLine(minValRange, axisBounds.Top + offset, minValRange, axisBounds.Top + offset + axisHeight);
                    }

                    if (isLast)
                    {
                        engine.DrawLine(maxValRange, axisBounds.Top + offset, maxValRange, axisBounds.Top + offset + axisHeight);
                    }

                    if (isLabelAvailable)
                    {
                        this.DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(labelPos, axisBounds.Top + offset + (height - size.Height) / 2), ContentAlignment.Near, ContentAlignment.Near, null);
                    }
                    break;
            }
        }

        /// <summary>
        /// Draws a boxed cell. A line runs along the row's outer edge over the clipped span, with
        /// the start pixel moved back and the end pixel moved forward by half a stroke. Full-height
        /// lines mark the range ends as isFirst and isLast allow.
        /// </summary>
        private void DrawAxisLabelGrid(IRenderEngine engine, IAxis axis, int offset, int height, double min, double max, DoubleRange labelMetaPair, bool isFirst = true, bool isLast = true, bool isLabelAvailable = true)
        {
            var minValRange = Convert(min);
            var maxValRange = Convert(max);
            var minValWithMargin = Convert(Math.Max(ActualMin, min));
            var maxValWithMargin = Convert(Math.Min(ActualMax, max));
            var size = engine.MeasureString(labelMetaPair.Name);
            bool isOutOfView = false;
            if (min < ActualMin &&
                (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Left))
                    || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom)))
                || (max > ActualMax)
                    && (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
                    || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Top))))
            {
                isOutOfView = true;
            }
            double deltaPos = (((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
                || ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom)))
                ? isOutOfView
                    ? ((axis.AxisType == AxisType.X) ? size.Width : size.Height) / 2d
                    : 0d
                : -(isOutOfView
                    ? ((axis.AxisType == AxisType.X) ? size.Width : size.Height) / 2d
                    : 0d);
            double startPos = minValWithMargin + deltaPos;
            double endPos = maxValWithMargin + deltaPos;
            var strokeGroup = axis.GetGroupStyle();
            double halfStroke = strokeGroup.StrokeThickness / 2;
            double[] dListClipPoints = new double[3] { startPos, (startPos + endPos) / 2, endPos };
            double[] AlignsList = axis.AxisType == AxisType.X
                ? new[] { strokeGroup.StrokeThickness / 2 + 2, -size.Width / 2, -strokeGroup.StrokeThickness / 2 - size.Width - 2 }
                : new[] { -strokeGroup.StrokeThickness / 2 - size.Height - 2, -size.Height / 2, strokeGroup.StrokeThickness / 2 + 2 };
            int index = 1;
            if ((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Left))
            {
                index = 0;
            }
            else if ((axis.AxisType == AxisType.X) && (axis.GroupTitleAlignment == AxisLabelAlignment.Right))
            {
                index = 2;
            }
            if ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Bottom))
            {
                index = 0;
            }
            else if ((axis.AxisType == AxisType.Y) && (axis.GroupTitleAlignment == AxisLabelAlignment.Top))
            {
                index = 2;
            }
            double labelPos = dListClipPoints[index] + AlignsList[index];
            switch (GetGroupPosition(axis))
            {
                case Position.Left:
                    engine.DrawLine(axisBounds.Right - offset - height, minValWithMargin - halfStroke, axisBounds.Right - offset - height, maxValWithMargin + halfStroke);
                    if (isFirst)
                    {
                        engine.DrawLine(axisBounds.Right - offset, minValRange, axisBounds.Right - offset - height, minValRange);
                    }

                    if (isLast)
                    {
                        engine.DrawLine(axisBounds.Right - offset, maxValRange, axisBounds.Right - offset - height, maxValRange);
                    }

                    if (isLabelAvailable)
                    {
                        DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(axisBounds.Right - offset - height + (height - size.Width) / 2, labelPos), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;

                case Position.Right:
                    engine.DrawLine(axisBounds.Left + offset + height, minValWithMargin - halfStroke, axisBounds.Left + offset + height, maxValWithMargin + halfStroke);
                    if (isFirst)
                    {
                        engine.DrawLine(axisBounds.Left + offset, minValRange, axisBounds.Left + offset + height, minValRange);
                    }

                    if (isLast)
                    {
                        engine.DrawLine(axisBounds.Left + offset, maxValRange, axisBounds.Left + offset + height, maxValRange);
                    }

                    if (isLabelAvailable)
                    {
                        this.DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(axisBounds.Left + offset + (height - size.Width) / 2, labelPos), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;

                case Position.Top:
                    engine.DrawLine(minValWithMargin - halfStroke, axisBounds.Bottom - offset - height, maxValWithMargin + halfStroke, axisBounds.Bottom - offset - height);
                    if (isFirst)
                    {
                        engine.DrawLine(minValRange, axisBounds.Bottom - offset, minValRange, axisBounds.Bottom - offset - height);
                    }

                    if (isLast)
                    {
                        engine.DrawLine(maxValRange, axisBounds.Bottom - offset, maxValRange, axisBounds.Bottom - offset - height);
                    }

                    if (isLabelAvailable)
                    {
                        DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(labelPos, axisBounds.Bottom - offset - height + (height - size.Height) / 2), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;

                case Position.Bottom:
                    engine.DrawLine(minValWithMargin - halfStroke, axisBounds.Top + offset + height, maxValWithMargin + halfStroke, axisBounds.Top + offset + height);
                    if (isFirst)
                    {
                        engine.DrawLine(minValRange, axisBounds.Top + offset, minValRange, axisBounds.Top + offset + height);
                    }

                    if (isLast)
                    {
                        engine.DrawLine(maxValRange, axisBounds.Top + offset, maxValRange, axisBounds.Top + offset + height);
                    }

                    if (isLabelAvailable)
                    {
                        this.DrawMeasuredLabel(engine, labelPos, labelMetaPair.Name, new _Point(labelPos, axisBounds.Top + offset + (height - size.Height) / 2), ContentAlignment.Near, ContentAlignment.Near, labelMetaPair.FullName);
                    }
                    break;
            }
        }
        
        /// <summary>
        /// Renders the axis of a radar or polar chart around the given center and radius.
        /// </summary>
        public void RenderPolar(IRenderEngine engine, IRadarChart radarChart)
        {
            // The Y axis (here called cartesian) runs outward from the centre. Each tick's pixel
            // value sets a radius from center.Y, gridlines are circles on polar plots or polygons
            // through the category angles on radar plots, and ticks and labels follow the
            // start-angle spoke. The X axis runs around the centre: each tick gets an angle, a
            // spoke gridline, a radial tick mark and a label just outside the radius. Custom label
            // dictionaries and group rows are not used here.
            if (sourceAxis.Position == Position.None)
            {
                return;
            }

            var ang = labelAngle;
            if (ang > 90) ang = 90;
            else if (ang < -90) ang = -90;

            var cartesian = this.IsVertical();
            var oc = this.IsNearSide();

            var min = sourceAxis.GetMin();
            var max = sourceAxis.GetMax();
            var range = max - min;

            var s0 = ((IStyleProvider)sourceAxis).GetStyle(null);

            var radius = radarChart.Radius;
            var center = radarChart.Center;
            bool polarPlot = radarChart.IsPolar;

            // set actual range
            autoMajorUnit = double.NaN;
            // The unit and first tick are chosen as in Render, without the histogram case.
            if (!double.IsNaN(range))
            {
                var actualMinorUnit = this.CalculateMajorUnit();
                if (actualMinorUnit == 0)
                {
                    // by default, divides the given range into its 1/10th magnitude
                    actualMinorUnit = this.NiceNumber(range) * 0.1;
                }
                autoMajorUnit = actualMinorUnit;

                var count = (int)(Math.Floor(range / actualMinorUnit) + 1d);
                var ticks = new List<double>();
                var labels = new List<string>();
                labelBounds.Clear();
                double v2 = Math.Floor(min / actualMinorUnit) * actualMinorUnit;
                if (v2 < min)
                {
                    v2 += actualMinorUnit;
                }

                bool isExplicitlyReassignedToFinalTicks = false;

                if (labelTexts != null && labelTexts.Count > 0)
                {
                    labels = labelTexts;
                    if (labelValues.Count == 0)
                    {
                        isExplicitlyReassignedToFinalTicks = true;
                        for (int k = 0; k < labels.Count; k++)
                        {
                            ticks.Add(k);
                        }
                    }
                    else
                    {
                        ticks = labelValues;
                    }
                }
                else if (isDate)
                {
                    this.GenerateDateLabels(v2, count, ticks, labels);
                }
                else if (double.IsNaN(sourceAxis.LogBase))
                {
                    this.GenerateLinearLabels(v2, count, actualMinorUnit, ticks, labels);
                }
                else
                {
                    this.GenerateLogLabels(rangeMin, rangeMax, sourceAxis.MajorUnit, ticks, labels, true);
                }

                count = Math.Min(ticks.Count, labels.Count);
                var _tl = sourceAxis.TickLength;
                double dir = 1;
                var tm = sourceAxis.MajorTickMarks;
                if (tm == TickMark.Outside)
                {
                    dir = 1;
                }
                else if (tm == TickMark.Inside)
                {
                    dir = -1;
                }
                else if (tm == TickMark.Cross)
                {
                    dir = 0;
                }
                var t1 = 0.5 * (dir - 1) * _tl;
                var t2 = 0.5 * (1 + dir) * _tl;
                var ha = this.GetLabelAlignment(cartesian);
                var majorGridStyle = ((IStyleProvider)sourceAxis).GetStyle("MajorGrid");
                var s1 = s0;
                engine.SetFill(s0.Stroke);
                engine.SetFont(s0.Font);

                for (int j = 0; j < count; j++)
                {
                    var t = ticks[j];
                    var str = labels[j];

                    // label visibility
                    var labelVisibility = sourceAxis.Labels && str != null;
                    if (labelVisibility && isExplicitlyReassignedToFinalTicks && sourceAxis.MajorUnit > 0)
                    {
                        if ((j % sourceAxis.MajorUnit) != 0)
                        {
                            labelVisibility = false;
                        }
                    }

                    if (t >= min && t <= max)
                    {
                        bool showgrid = sourceAxis.MajorGrid;
                        if (cartesian)
                        {
                            var xc = Convert(t);
                            // yc is the distance from the centre, computed as center.Y minus the
                            // converted pixel.
                            var yc = radarChart.Center.Y - xc;

                            if (showgrid)
                            {
                                engine.SetStroke(majorGridStyle.Stroke);
                                engine.SetStrokeThickness(majorGridStyle.StrokeThickness);
                                engine.SetStrokePattern(majorGridStyle.StrokePattern);

                                engine.SetFill(null);

                                if (polarPlot)
                                {
                                    // concentric circle on a polar chart
                                    if (yc > 0)
                                    {
                                        // Only positive radii get a circle.
                                        engine.DrawEllipse(radarChart.Center.X, radarChart.Center.Y, yc, yc);
                                    }
                                }
                                else
                                {
                                    // Radar gridlines join each category angle to the previous
                                    // one, wrapping from the last to the first so the polygon
                                    // closes; fewer than two categories draw nothing.
                                    var axisValues = radarChart.AxisX.GetValues();

                                    if (axisValues != null && axisValues.Count > 1)
                                    {
                                        for (int i = 0; i < axisValues.Count; i++)
                                        {
                                            double angleA = ConvAngle(radarChart, axisValues[i == 0 ? axisValues.Count - 1 : i - 1]);
                                            double angleB = ConvAngle(radarChart, axisValues[i]);
                                            engine.DrawLine(
                                                yc * Math.Cos(angleA) + center.X, yc * Math.Sin(angleA) + center.Y,
                                                yc * Math.Cos(angleB) + center.X, yc * Math.Sin(angleB) + center.Y);
                                        }
                                    }
                                }
                            }
                            engine.SetStrokePattern(null);
                            engine.SetStroke(s1.Stroke);
                            engine.SetStrokeThickness(s1.StrokeThickness);

                            // Start angle in degrees minus a quarter turn, so StartAngle 0 gives
                            // the direction (cos, sin) = (0, −1).
                            double theta0 = radarChart.StartAngle * Math.PI / 180 - Math.PI / 2;
                            var xcStart = yc * Math.Cos(theta0) + center.X;
                            var ycStart = yc * Math.Sin(theta0) + center.Y;

                            if (oc)
                            {
                                if (tm != TickMark.None)
                                {
                                    // Tick marks run perpendicular to the start spoke, along (−sin
                                    // θ, cos θ), from t1 to t2.
                                    engine.DrawLine(
                                        xcStart - t1 * Math.Sin(theta0), ycStart + t1 * Math.Cos(theta0),
                                        xcStart - t2 * Math.Sin(theta0), ycStart + t2 * Math.Cos(theta0));
                                }

                                if (labelVisibility)
                                {
                                    engine.SetFill(s0.Stroke);
                                    // The label's vertical position is the converted pixel itself,
                                    // not a point on the spoke.
                                    var p = new _Point(xcStart - t2 - 4, xc);
                                    if (ang > 0)
                                    {
                                        if (ang == 90)
                                        {
                                            p.X += 4; // Avoid instrusion into the graph
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Center, ContentAlignment.Far, p, ang);
                                        }
                                        else
                                        {
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Far, ContentAlignment.Center, p, ang);
                                        }
                                    }
                                    else if (ang < 0)
                                    {
                                        if (ang == -90)
                                        {
                                            p.X += 4; // Avoid instrusion into the graph
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Center, ContentAlignment.Near, p, ang);
                                        }
                                        else
                                        {
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Far, ContentAlignment.Center, p, ang);
                                        }
                                    }
                                    else
                                    {
                                        this.DrawMeasuredLabel(engine, t, str, p, ContentAlignment.Far, ha);
                                    }
                                }
                            }
                            else
                            {
                                // Far-side radial ticks and labels are placed from the band's left
                                // edge at the converted pixel, not along the spoke.
                                if (tm != TickMark.None)
                                {
                                    engine.DrawLine(axisBounds.Left + t1, xc, axisBounds.Left + t2, xc);
                                }
                                if (labelVisibility)
                                {
                                    engine.SetFill(s0.Stroke);
                                    var p = new _Point(axisBounds.Left + t2 + 4, xc);
                                    if (ang > 0)
                                    {
                                        if (ang == 90)
                                        {
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Center, ContentAlignment.Near, p, ang);
                                        }
                                        else
                                        {
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Near, ContentAlignment.Center, p, ang);
                                        }
                                    }
                                    else if (ang < 0)
                                    {
                                        if (ang == -90)
                                        {
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Center, ContentAlignment.Far, p, ang);
                                        }
                                        else
                                        {
                                            RenderUtils.RenderRotatedText(engine, str, p, ContentAlignment.Near, ContentAlignment.Center, p, ang);
                                        }
                                    }
                                    else
                                    {
                                        this.DrawMeasuredLabel(engine, t, str, p, ContentAlignment.Near, ha);
                                    }
                                }
                            }
                        }
                        else
                        {
                            double dAngleForLabel = ConvAngle(radarChart, t);
                            // Labels sit 4 pixels outside the radius on the tick's angle.
                            double dTmpPoint = radius + 4;
                            double cosine = Math.Cos(dAngleForLabel);
                            double sine = Math.Sin(dAngleForLabel);
                            double Xpos = dTmpPoint * cosine + center.X;
                            double Ypos = dTmpPoint * sine + center.Y;

                            double dPixelPositionValue = Convert(t);
                            // A tick whose pixel cannot be computed keeps its spoke and tick mark
                            // but loses its label.
                            if (double.IsNaN(dPixelPositionValue) || double.IsInfinity(dPixelPositionValue))
                            {
                                labelVisibility = false;
                            }
                            if (showgrid)
                            {
                                double xLength = radius * cosine + center.X;
                                double yLength = radius * sine + center.Y;

                                engine.SetStroke(majorGridStyle.Stroke);
                                engine.SetStrokeThickness(majorGridStyle.StrokeThickness);
                                engine.SetStrokePattern(majorGridStyle.StrokePattern);
                                
                                engine.DrawLine(center.X, center.Y, xLength, yLength);
                            }

                            engine.SetStrokePattern(null);
                            engine.SetStroke(s1.Stroke);
                            engine.SetStrokeThickness(s1.StrokeThickness);

                            if (tm != TickMark.None)
                            {
                                // radial offsets of major tick
                                double r1 = radius + t1;
                                double r2 = radius + t2;

                                double xGridStart = r1 * cosine + center.X;
                                double yGridStart = r1 * sine + center.Y;
                                double xGridEnd = r2 * cosine + center.X;
                                double yGridEnd = r2 * sine + center.Y;

                                engine.DrawLine(xGridStart, yGridStart, xGridEnd, yGridEnd);
                            }

                            if (labelVisibility)
                            {
                                engine.SetFill(s0.Stroke);
                                var p = new _Point(Xpos, Ypos);
                                // The text's alignment follows the angle of the label position.
                                var align = ConvAngleToAlignment(dAngleForLabel * 180 / Math.PI);
                                this.DrawMeasuredLabel(engine, t, str, p, (int)align.X, (int)align.Y);
                            }
                        }
                    }
                }
            }

            // draw axis line
            if (sourceAxis.AxisLine)
            {
                engine.SetStroke(s0.Stroke);
                engine.SetStrokeThickness(s0.StrokeThickness);
                engine.SetStrokePattern(s0.StrokePattern);
                engine.SetFill(null);
                if (cartesian)
                {
                    // The radial axis line is the start-angle spoke from the centre out to the
                    // radius.
                    double thetaZero = radarChart.StartAngle * Math.PI / 180 - Math.PI / 2;
                    var xc = radius * Math.Cos(thetaZero) + center.X;
                    var yc = radius * Math.Sin(thetaZero) + center.Y;
                    engine.DrawLine(center.X, center.Y, xc, yc);
                }
                else
                {
                    if (polarPlot)
                    {
                        engine.DrawEllipse(center.X, center.Y, radius, radius);
                    }
                    else
                    {
                        var axisValues = radarChart.AxisX.GetValues();
                        if (axisValues != null && axisValues.Count > 1)
                        {
                            for (int i = 0; i < axisValues.Count; i++)
                            {
                                double angleA = ConvAngle(radarChart, axisValues[i == 0 ? axisValues.Count - 1 : i - 1]);
                                double angleB = ConvAngle(radarChart, axisValues[i]);

                                // Category pairs where either angle is NaN leave a gap in the
                                // outline.
                                if (!double.IsNaN(angleA) && !double.IsNaN(angleB))
                                    engine.DrawLine(
                                        radius * Math.Cos(angleA) + center.X, radius * Math.Sin(angleA) + center.Y,
                                        radius * Math.Cos(angleB) + center.X, radius * Math.Sin(angleB) + center.Y);
                            }
                        }
                    }
                }
            }
        }

        private double ConvAngle(IRadarChart radarChart, double val)
        {
            // Delegates to the chart, which maps axis values to angles in radians.
            return radarChart.ConvertAngle(val);
        }

        /// <summary>
        /// Maps a label direction in degrees to horizontal and vertical alignment codes 0, 1 and 2.
        /// The angle is brought into −180..180 once, so inputs within ±540 are handled. |angle|
        /// below 90 gives horizontal 0, above 90 gives 2, and exactly 90 gives 1. −90 gives
        /// vertical 2, 90 gives 0, and others 1. So 0 degrees yields (0, 1) and 180 yields (2, 1).
        /// </summary>
        private _Point ConvAngleToAlignment(double ang)
        {
            if (ang < -180)
            {
                ang += 360;
            }
            else if (ang > 180)
            {
                ang -= 360;
            }

            _Point align = new _Point();
            if (ang == -90)
            {
                align.Y = 2;
            }
            else if (ang == 90)
            {
                align.Y = 0;
            }
            else
            {
                align.Y = 1;
            }

            if (Math.Abs(ang) < 90)
            {
                align.X = -1;
            }
            else if (Math.Abs(ang) > 90)
            {
                align.X = 1;
            }

            align.X++;
            return align;
        }

        /// <summary>
        /// Draws one rotated horizontal-axis label and reports whether it was drawn. Text is
        /// trimmed or wrapped to the larger of the wrap width times cos(angle) and the band height
        /// minus the title. Wrap 60 at −45 gives 42.4, a 50 band with a 14 title gives 36, so 42.4
        /// is used. With OverlappingLabels None the label is drawn only if its box is free of
        /// earlier labels.
        /// </summary>
        private bool RenderRotatedLabel(IRenderEngine engine, string text, _Point point, double angle, bool nearSide)
        {
            double maxWidth = Math.Max(wrapWidth * Math.Cos(angle * Math.PI / 180), axisBounds.Height - TitleSize.Height);
            if (sourceAxis.OverlappingLabels == OverlappingLabels.Trim)
            {
                text = RenderUtils.Compact(engine, text, maxWidth, EllipsisFormat.End);
            }
            else if (sourceAxis.OverlappingLabels == OverlappingLabels.WordWrap)
            {
                text = RenderUtils.Wrap(engine, text, maxWidth, 0);
            }
            var size = engine.MeasureString(text);
            // The box is built from the text's height plus 2 and its width, in that order, at the
            // anchor point.
            var rect = new _Rect(point.X, point.Y, size.Height + 2, size.Width);
            var visible = sourceAxis.OverlappingLabels != OverlappingLabels.None || this.IsFree(rect);
            if (visible)
            {
                labelBounds.Add(rect);
                if (angle != 90 && angle != -90)
                {
                    if (nearSide)
                    {
                        // Increases Y on the near side and decreases it on the far side, by half
                        // the text height times |sin(angle)|.
                        point.Y += 0.5 * size.Height * Math.Abs(Math.Sin(angle * Math.PI / 180));
                    }
                    else
                    {
                        point.Y -= 0.5 * size.Height * Math.Abs(Math.Sin(angle * Math.PI / 180));
                    }
                }
                // Near-side labels use alignment 2 for positive angles and 0 for negative ones;
                // far-side labels use the reverse.
                int align = nearSide ? 2 : 0;
                if (angle > 0)
                {
                    RenderUtils.RenderRotatedText(engine, text, point, align, ContentAlignment.Center, point, angle);
                    return visible;
                }
                if (angle < 0)
                {
                    RenderUtils.RenderRotatedText(engine, text, point, 2 - align, ContentAlignment.Center, point, angle);
                }
            }
            return visible;
        }

        /// <summary>
        /// Maps LabelAlignment to 0, 1 or 2, with 1 as the default. Top and Bottom act only on
        /// vertical axes; Left and Right act only on horizontal ones.
        /// </summary>
        private int GetLabelAlignment(bool vertical)
        {
            int result = 1;
            switch (sourceAxis.LabelAlignment)
            {
                case AxisLabelAlignment.Top:
                    if (vertical) result = 0;
                    break;
                case AxisLabelAlignment.Left:
                    if (!vertical) result = 0;
                    break;
                case AxisLabelAlignment.Bottom:
                    if (vertical) result = 2;
                    break;
                case AxisLabelAlignment.Right:
                    if (!vertical) result = 2;
                    break;
            }
            return result;
        }

        private string FormatExponent(double value)
        {
            return this.ToSuperscript(value.ToString());
        }

        /// <summary>
        /// Replaces each digit with its superscript form and '.' with a middle dot, keeping other
        /// characters: "-2" becomes "-²" and "2.5" becomes "²·⁵".
        /// </summary>
        private string ToSuperscript(string text)
        {
            var sb = new StringBuilder(text);
            char[] source = new char[] { '⁰', '¹', '²', '³', '⁴', '⁵', '⁶', '⁷', '⁸', '⁹' };

            for (int i = 0; i < sb.Length; i++)
            {
                sb[i] = char.IsDigit(sb[i]) ? source[sb[i] - '0'] : (sb[i] == '.') ? '·' : sb[i];
            }
            return sb.ToString();
        }

        /// <summary>
        /// Formats a log-axis value. NaN or sub-1 bases give an empty string. Fractional bases,
        /// bases up to 2, or a NaN MajorUnit give "base exponent" with the rounded exponent in
        /// superscript: 1000 on base 10 gives "10 ³". Otherwise the base is factored out while it
        /// divides evenly, so with MajorUnit set, 3000 gives " 3 * 10 ³".
        /// </summary>
        private string FormatLogValue(double value)
        {
            double basen = sourceAxis.LogBase;
            if (double.IsNaN(basen) || basen < 1)
            {
                return "";
            }
            if (sourceAxis.LogBase != Math.Truncate(sourceAxis.LogBase) || sourceAxis.LogBase <= 2 || double.IsNaN(sourceAxis.MajorUnit))
            {
                return string.Format("{0} {1}", sourceAxis.LogBase, FormatExponent(Math.Round(Math.Log(value, sourceAxis.LogBase))));
            }
            var n = 0;
            while ((value % basen) == 0)
            {
                value /= basen;
                n++;
            }
            return string.Format(" {0} * {1} {2}", value, basen, FormatExponent(n));
        }

        /// <summary>
        /// Turns an axis value into label text. A formatter from IAxis2 wins. Dates use the axis
        /// Format or the default date format. Numbers on natural-log axes show "e" with a
        /// superscript exponent, and Format "exp" on log axes goes to FormatLogValue. X, x and D
        /// formats apply to the rounded integer; any other format goes to double.ToString. Any
        /// exception falls back to the plain value string.
        /// </summary>
        public string FormatValue(double value)
        {
            string result;
            try
            {
                var formatter = (sourceAxis2 != null) ? sourceAxis2.Formatter : null;
                if (isDate)
                {
                    var format = (string.IsNullOrEmpty(sourceAxis.Format) ? dateFormat : sourceAxis.Format);
                    if (formatter != null)
                    {
                        result = formatter.Format(format, DataUtils.FromOADate(value), null);
                    }
                    else
                    {
                        result = DataUtils.FromOADate(value).ToString(format);
                    }
                }
                else
                {
                    var format = sourceAxis.Format;
                    if (formatter != null)
                    {
                        result = formatter.Format(format, value, null);
                    }
                    else if (string.IsNullOrEmpty(format) || sourceAxis.LogBase == Math.E)
                    {
                        if (sourceAxis.LogBase == Math.E)
                        {
                            // The value e² becomes "e ²"; non-positive values get an empty label.
                            result = value > 0 ? "e " + FormatExponent(Math.Round(Math.Log(value))) : "";
                        }
                        else
                        {
                            result = value.ToString();
                        }
                    }
                    else
                    {
                        var trimmed = format.Trim();
                        if (sourceAxis.LogBase > 1 && format == "exp")
                        {
                            result = (value > 0) ? FormatLogValue(value) : "";
                        }
                        else if (trimmed.StartsWith("X") || trimmed.StartsWith("x") || trimmed.StartsWith("D"))
                        {
                            // In .NET the X and D specifiers work only on integral types, so the
                            // value is rounded first: 254.6 with "X" gives "FF".
                            result = ((int)(Math.Round(value))).ToString(format);
                        }
                        else
                        {
                            result = value.ToString(format);
                        }
                    }
                }
            }
            catch (Exception)
            {
                result = value.ToString();
            }
            return result;
        }

        /// <summary>
        /// Chooses the converter and its constants from the axis limits and axisBounds, and a
        /// custom converter wins. Equal limits give scale and offset 0, so every value maps to 0.
        /// For a linear X axis, pixel = left + (v − min)·width/(max − min): min 0, max 100, left 50
        /// and width 200 put 25 at 100. A linear Y axis maps min to top + height and max to top,
        /// and Reversed swaps the ends.
        /// </summary>
        private void UpdateConversion()
        {
            if (customConvert != null)
            {
                converter = ConvertCustom;
                return;
            }
            double min = sourceAxis.GetMin();
            double max = sourceAxis.GetMax();
            if (min == max)
            {
                convOffset = convScale = 0d;
                converter = ConvertLinear;
                return;
            }
            double left = axisBounds.Left;
            double width = axisBounds.Width;
            double top = axisBounds.Top;
            double height = axisBounds.Height;
            AxisType axisType = sourceAxis.AxisType;
            double logBase = sourceAxis.LogBase;
            if (double.IsNaN(logBase) || (logBase <= 0.0))
            {
                if (sourceAxis.Reversed)
                {
                    if (axisType == AxisType.Y)
                    {
                        convScale = height / (max - min);
                        convOffset = top - min * height / (max - min);
                    }
                    else
                    {
                        convScale = (0.0 - width) / (max - min);
                        convOffset = left + width + min * width / (max - min);
                    }
                }
                else if (axisType == AxisType.Y)
                {
                    convScale = (0 - height) / (max - min);
                    convOffset = top + height + min * height / (max - min);
                }
                else
                {
                    convScale = width / (max - min);
                    convOffset = left - min * width / (max - min);
                }
                converter = ConvertLinear;
                return;
            }
            // A positive LogBase maps ln v the same way, and the base does not change positions,
            // since only ratios of logarithms matter. Min 1, max 100, left 0 and width 200 give a
            // scale of 200/ln 100 ≈ 43.4, placing 10 at 100.
            double value = Math.Log(max / min);
            if (sourceAxis.Reversed)
            {
                if (axisType == AxisType.Y)
                {
                    convScale = height / value;
                    convOffset = top - convScale * Math.Log(min);
                }
                else
                {
                    convScale = (0.0 - width) / value;
                    convOffset = left + width - convScale * Math.Log(min);
                }
            }
            else if (axisType == AxisType.Y)
            {
                convScale = (0.0 - height) / value;
                convOffset = top + height - convScale * Math.Log(min);
            }
            else
            {
                convScale = width / value;
                convOffset = left - convScale * Math.Log(min);
            }
            converter = ConvertLog;
        }

        private double ConvertLinear(double value)
        {
            return convOffset + convScale * value;
        }

        private double ConvertLog(double value)
        {
            // Non-positive values have no logarithm and map to NaN, which the drawing code treats
            // as invalid.
            if (value <= 0.0)
            {
                return double.NaN;
            }
            return convOffset + convScale * Math.Log(value);
        }

        public double Convert(double val)
        {
            return converter(val);
        }

        /// <summary>
        /// Inverse of Convert, taking a pixel back to an axis value computed from rangeMin and
        /// rangeMax. The custom inverse receives the pixel, mirrored for reversed axes, plus the
        /// axis start and end pixels. A NaN LogBase uses the linear inverse: with 0 to 100 over
        /// left 50 and width 200, pixel 100 gives 25. Otherwise the pixel's fraction along the axis
        /// is interpolated in log space; the base cancels out, so 1 to 100 at fraction 0.5 gives
        /// 10.
        /// </summary>
        public double ConvertBack(double val)
        {
            // An empty range has no inverse and returns 0, before the custom inverse is consulted.
            if (rangeMax == rangeMin)
            {
                return 0d;
            }

            double x = axisBounds.Left;
            double width = axisBounds.Width;
            double y = axisBounds.Top;
            double height = axisBounds.Height;
            double range = rangeMax - rangeMin;
            double logBase = sourceAxis.LogBase;
            AxisType axisType = sourceAxis.AxisType;
            if (customConvertBack != null)
            {
                double axisMin = (axisType == AxisType.X) ? axisBounds.Left : axisBounds.Top;
                double axisMax = axisMin + ((axisType == AxisType.X) ? axisBounds.Width : axisBounds.Height);
                if (sourceAxis.Reversed)
                {
                    val = axisMax - (val - axisMin);
                }
                return customConvertBack(val, axisMin, axisMax);
            }
            if (double.IsNaN(logBase))
            {
                if (sourceAxis.Reversed)
                {
                    if (axisType == AxisType.Y)
                    {
                        return rangeMin + (((val - y) * range) / height);
                    }
                    return rangeMin + (((((x + width) - val) * range) / width));
                }
                if (axisType == AxisType.Y)
                {
                    return rangeMax - (((val - y) * range) / height);
                }
                return rangeMin + (((val - x) * range) / width);
            }
            double lr = 0;
            if (sourceAxis.Reversed)
            {
                if (axisType == AxisType.Y)
                {
                    lr = (val - y) / height;
                }
                else
                {
                    lr = 1 - ((val - x) / width);
                }
            }
            else if (axisType == AxisType.Y)
            {
                lr = 1 - ((val - y) / height);
            }
            else
            {
                lr = (val - x) / width;
            }
            return Math.Pow(logBase, (Math.Log(rangeMin) + (Math.Log(rangeMax) - Math.Log(rangeMin)) * lr) / Math.Log(logBase));
        }

        /// <summary>
        /// With IAxis2.RoundLimits, rounds a limit outward to a multiple of the computed major
        /// unit: unit 20 takes 87 up to 100 and 13 down to 0. The unit comes from
        /// CalculateMajorUnit, which reads the current animated limits and the last measured label
        /// size.
        /// </summary>
        private double RoundLimit(double value, double range, bool up)
        {
            var ax = sourceAxis as IAxis2;
            if (ax != null && ax.RoundLimits)
            {
                var smu = this.CalculateMajorUnit();
                if (smu == 0)
                {
                    smu = this.NiceNumber(range) * 0.1;
                }
                if (smu > 0)
                {
                    if (up)
                    {
                        value = Math.Ceiling(value / smu) * smu;
                    }
                    else
                    {
                        value = Math.Floor(value / smu) * smu;
                    }
                }
            }
            return value;
        }

        /// <summary>
        /// Recomputes the axis range and label lists from new data. The axis limits seen so far
        /// become the animation start, and the data type flags are set. Explicit Min and Max
        /// override the data limits, and the chosen limits then pass through RoundLimit; polar
        /// angle axes default to 0 to 360 instead. Custom labels on the axis replace the passed
        /// lists; otherwise the passed labels and values are copied into the fields.
        /// </summary>
        public void UpdateActualLimits(DataType? dataType, double dataMin, double dataMax, List<string> labels = null, List<double> values = null)
        {
            var ominl = sourceAxis.GetMin();
            var omaxl = sourceAxis.GetMax();
            prevMin = ominl;
            prevMax = omaxl;

            isDate = dataType.GetValueOrDefault() == DataType.Date;
            this.isNumber = dataType == DataType.Number;

            // effective min/max
            var usemin = sourceAxis.Min;
            var usemax = sourceAxis.Max;

            if (IsPolarAngular())
            {
                rangeMin = DataUtils.IsValid(usemin) ? usemin : 0d;
                rangeMax = DataUtils.IsValid(usemax) ? usemax : 360d;
            }
            else
            {
                var datamin = DataUtils.IsValid(usemin) ? usemin : dataMin;
                var datamax = DataUtils.IsValid(usemax) ? usemax : dataMax;
                rangeMin = this.RoundLimit(datamin, datamax - datamin, false);
                rangeMax = this.RoundLimit(datamax, datamax - datamin, true);
            }
            
            // Without RoundLimits, an empty range is widened on each side that is not set
            // explicitly: data 5 to 5 becomes 4.5 to 5.5. With both limits set explicitly to 5,
            // the last step gives 5 to 5.5.
            if (rangeMin == rangeMax)
            {
                if (!DataUtils.IsValid(usemin))
                {
                    rangeMin -= 0.5;
                }
                if (!DataUtils.IsValid(usemax))
                {
                    rangeMax += 0.5;
                }
                if (rangeMin == rangeMax)
                {
                    rangeMax += 0.5;
                }
            }

            var logBase = sourceAxis.LogBase;
            // Log axes need positive limits: a non-positive minimum becomes 1, and a maximum not
            // above it becomes the minimum + 1.
            if (logBase > 0)
            {
                if (rangeMin <= 0)
                {
                    rangeMin = 1;
                }
                if (rangeMax <= rangeMin)
                {
                    rangeMax = rangeMin + 1;
                }
            }

            if (isDate)
            {
                dateFormat = DateAxisSteps.GetDefaultFormat(rangeMax, rangeMin);
            }

            // custom labels
            var labels0 = sourceAxis.CustomLabels;
            if (labels0 != null)
            {
                labelTexts.Clear();
                labelValues.Clear();
                foreach (var pair in labels0)
                {
                    labelTexts.Add(pair.Value);
                    labelValues.Add(pair.Key);
                }
            }
            else
            {
                labelTexts.Clear();
                if (labels != null)
                    labelTexts.AddRange(labels);
                labelValues.Clear();
                if (values != null)
                    labelValues.AddRange(values);
            }
        }

        internal IEnumerable<DoubleRange> GroupLabelSource { get; set; }
        /// <summary>
        /// Adds tick and label entries for the exact limits when LabelMax or LabelMin is set. Both
        /// go to the front, the minimum last, so with both the list starts [rangeMin, rangeMax, …].
        /// hasMinLabel and hasMaxLabel record this so CalculateMinorTicks can skip them. With null
        /// labels it returns before resetting the flags, which keep their previous values.
        /// </summary>
        private void AddLimitLabels(List<double> ticks, List<string> labels)
        {
            if (labels == null)
            {
                return;
            }
            this.hasMinLabel = this.hasMaxLabel = false;
            int last = ticks.Count - 1;
            if (this.sourceAxis.LabelMax)
            {
                // The maximum is compared with the last regular tick, taken before any insertion.
                if ((ticks.Count == 0) || (this.rangeMax != ticks[last]))
                {
                    ticks.Insert(0, this.rangeMax);
                    labels.Insert(0, this.FormatValue(this.rangeMax));
                    this.hasMaxLabel = true;
                }
            }
            // The minimum is compared with the current first entry, which may already be the
            // inserted maximum.
            if (this.sourceAxis.LabelMin && ((ticks.Count == 0) || (this.rangeMin != ticks[0])))
            {
                ticks.Insert(0, this.rangeMin);
                labels.Insert(0, this.FormatValue(this.rangeMin));
                this.hasMinLabel = true;
            }
        }

        /// <summary>
        /// Emits up to count + 1 values from start in steps of step, stopping once past rangeMax,
        /// then adds limit labels. Rounding to 14 decimals removes sums like 0.30000000000000004
        /// for 3 × 0.1. Start 0, step 20 and a range of 0 to 100 give 0, 20, …, 100; the seventh
        /// candidate, 120, ends the loop.
        /// </summary>
        private void GenerateLinearLabels(double start, int count, double step, List<double> ticks, List<string> labels)
        {
            for (var k = 0; k <= count; k++)
            {
                double value = Math.Round(start + step * k, 14);
                if (value > this.rangeMax)
                {
                    break;
                }
                var item = this.FormatValue(value);
                ticks.Add(value);
                labels.Add(item);
            }
            this.AddLimitLabels(ticks, labels);
        }

        /// <summary>
        /// Returns the start of the unit containing date, moved count units forward, with the time
        /// of day dropped; index receives the day, month, quarter, week block or year number.
        /// Quarters start in January, April, July or October: 15 August gives 1 July with count 0
        /// and 1 October with count 1. Weeks are 7-day blocks counted from 1 January, so 10 January
        /// falls in block 2, which starts on 8 January.
        /// </summary>
        private DateTime AdvanceTimeUnit(TimeUnits unit, DateTime date, int count, ref int index)
        {
            var dt1 = new DateTime(date.Year, date.Month, date.Day);
            index = 0;
            switch (unit)
            {
                case TimeUnits.Day:
                    dt1 = dt1.AddDays(count);
                    index = date.Day;
                    break;
                case TimeUnits.Month:
                    dt1 = dt1.AddDays(1 - dt1.Day).AddMonths(count);
                    index = date.Month;
                    break;
                case TimeUnits.Quarter:
                    index = ((dt1.Month + 2) / 3);
                    dt1 = dt1.AddDays(1 - dt1.DayOfYear).AddMonths((index - 1 + count) * 3);
                    break;
                case TimeUnits.Week:
                    index = (dt1.DayOfYear + 6) / 7;
                    dt1 = dt1.AddDays(1 - dt1.DayOfYear).AddDays((index - 1 + count) * 7);
                    break;
                case TimeUnits.Year:
                    dt1 = dt1.AddDays(1 - dt1.DayOfYear).AddYears(count);
                    index = date.Year;
                    break;
            }
            return dt1;
        }

        /// <summary>
        /// Lists unit starts from the first one on or after start up to the end of the end day. 15
        /// August by month gives 1 September first, since 1 August is earlier.
        /// </summary>
        private void GenerateTimeUnitDates(TimeUnits unit, DateTime start, DateTime end, double step, List<DateTime> dates)
        {
            var index = 0;
            var dt = new DateTime(start.Year, start.Month, start.Day);
            var dt2 = new DateTime(end.Year, end.Month, end.Day, 23, 59, 59);
            var dt3 = this.AdvanceTimeUnit(unit, dt, 0, ref index);
            if (dt3 < dt)
            {
                dt3 = this.AdvanceTimeUnit(unit, dt3, 1, ref index);
            }
            while (dt3 <= dt2)
            {
                dates.Add(dt3);
                // A fractional unit step is rounded, so 1.4 months steps by 1. A step that rounds
                // to 0 advances by one unit.
                dt3 = this.AdvanceTimeUnit(unit, dt3, Math.Max(1, (int)Math.Round(step)), ref index);
            }
        }

        /// <summary>
        /// Builds date ticks and labels over rangeMin..rangeMax. With a positive MajorUnit and a
        /// TimeUnit, ticks fall on calendar unit starts. Otherwise the step is MajorUnit days or a
        /// round step from DateAxisSteps. Automatic steps of 365 days or more tick on 1 January and
        /// steps of 30 days or more on the 1st; shorter steps tick at fixed intervals. Limit labels
        /// are added at the end.
        /// </summary>
        private void GenerateDateLabels(double start, int count, List<double> ticks, List<string> labels)
        {
            double imin = this.rangeMin;
            double imax = this.rangeMax;
            var dt = DataUtils.FromOADate(this.rangeMin);
            var dt2 = DataUtils.FromOADate(this.rangeMax);
            var format = this.sourceAxis.Format;
            // Caps the label count at 12, so the automatic target span is at least a twelfth of
            // the range.
            double maxCount = this.GetMaxLabelCount(this.sourceAxis.AxisType == AxisType.Y, true);
            if (maxCount > 12)
            {
                maxCount = 12;
            }
            var timeSpan = TimeSpan.FromDays((this.rangeMax - this.rangeMin) / maxCount);
            bool useValue = double.IsNaN(this.sourceAxis.MajorUnit) || (this.sourceAxis.MajorUnit <= 0);
            if (!useValue && this.sourceAxis.TimeUnit != TimeUnits.None)
            {
                var list = new List<DateTime>();
                this.GenerateTimeUnitDates(this.sourceAxis.TimeUnit, dt, dt2, this.sourceAxis.MajorUnit, list);
                foreach (var date2 in list)
                {
                    var dtVal = DataUtils.ToOADate(date2);
                    ticks.Add(dtVal);
                    labels.Add(FormatValue(dtVal));
                }

                this.AddLimitLabels(ticks, labels);
                return;
            }
            var span2 = useValue ? DateAxisSteps.GetRoundStep(timeSpan, format) : TimeSpan.FromDays(this.sourceAxis.MajorUnit);
            long stepTicks = span2.Ticks;
            double roundedMin = DateAxisSteps.RoundToStep(imin, span2.TotalDays, false);
            if (!double.IsNaN(roundedMin))
            {
                imin = roundedMin;
            }
            double roundedMax = DateAxisSteps.RoundToStep(imax, span2.TotalDays, true);
            if (!double.IsNaN(roundedMax))
            {
                imax = roundedMax;
            }
            DateTime time2 = DataUtils.FromOADate(imin);
            DataUtils.FromOADate(imax);

            if (span2.TotalDays >= 365 && useValue)
            {
                // Year ticks begin at the first 1 January on or after the range start; a 730-day
                // step ticks every 2 years.
                time2 = new DateTime(dt.Year, 1, 1);
                if (time2 < dt)
                {
                    time2 = time2.AddYears(1);
                }
                int iYear = (int)(span2.TotalDays / 365);
                for (DateTime dtA = time2; dtA <= dt2; dtA = dtA.AddYears(iYear))
                {
                    var divLoc = DataUtils.ToOADate(dtA);
                    ticks.Add(divLoc);
                    labels.Add(FormatValue(divLoc));
                }
            }
            else if ((span2.TotalDays >= 30) && useValue)
            {
                time2 = new DateTime(dt.Year, dt.Month, 1);
                if (time2 < dt)
                {
                    time2 = time2.AddMonths(1);
                }

                // Month ticks: a 90-day step ticks every third month, starting from the first 1st
                // on or after the range start.
                var iMonth = (int)(span2.TotalDays / 30);
                for (DateTime dtA = time2; dtA <= dt2; dtA = dtA.AddMonths(iMonth))
                {
                    var divLoc = DataUtils.ToOADate(dtA);
                    ticks.Add(divLoc);
                    labels.Add(FormatValue(divLoc));
                }
            }
            else
            {
                // Jumps whole steps from the rounded minimum to near the range start, then keeps
                // only ticks at or after it. A rounded minimum of Monday 00:00, a start of
                // Wednesday 10:00 and a 1-day step jump 2 days to Wednesday 00:00, which is
                // skipped, so Thursday comes first.
                DateTime dtB = time2;
                long longTime = (dt - dtB).Ticks;
                if (longTime > stepTicks)
                {
                    dtB = dtB.AddTicks((longTime / stepTicks) * stepTicks);
                }
                while (dtB <= dt2)
                {
                    if (dtB >= dt)
                    {
                        var divLoc = DataUtils.ToOADate(dtB);
                        ticks.Add(divLoc);
                        labels.Add(FormatValue(divLoc));
                    }
                    dtB = dtB.AddTicks(stepTicks);
                }
            }
            this.AddLimitLabels(ticks, labels);
        }

        /// <summary>
        /// Builds log ticks from the power of the base at or below min to the one at or above max.
        /// Within each power the values are power × (1 + i·step) while i·step &lt; base − 1. The
        /// default step equals the base, so only powers appear: base 10 over 1..1000 gives 1, 10,
        /// 100 and 1000. A unit of 2 gives 1, 3, 5, 7 and 9 times each power. Values outside [min,
        /// max] are dropped.
        /// </summary>
        private void GenerateLogLabels(double min, double max, double unit, List<double> ticks, List<string> labels, bool isMajor)
        {
            double logBase = this.sourceAxis.LogBase;
            double logOfBase = Math.Log(logBase);
            double firstPower = Math.Floor((Math.Log(min) / logOfBase));
            double lastPower = Math.Ceiling((Math.Log(max) / logOfBase));
            double step = logBase;
            bool defaultStep = true;
            if (unit > 0)
            {
                defaultStep = false;
                step = unit;
            }
            // Estimated tick count, used only to thin major ticks.
            double tickCount = (((lastPower - firstPower) + 1) * logBase) / step;
            if (step > logBase)
            {
                step = logBase;
            }
            // Fractional bases always step by the base, so only powers are produced.
            if (Math.Truncate(logBase) != logBase)
            {
                defaultStep = false;
                step = logBase;
            }
            int increment = 1;
            if (isMajor)
            {
                var n = this.GetMaxLabelCount(this.IsVertical(), false);
                if (tickCount > n)
                {
                    // Major ticks are thinned to the label capacity: 40 estimated ticks with room
                    // for 8 labels take every 6th multiple, since Floor(40/8 + 1) = 6.
                    increment = (int)Math.Floor(tickCount / n + 1);
                }
            }
            else if (defaultStep)
            {
                // Default minor ticks step by 1: 1 through 9 times each power on base 10.
                step = 1;
            }
            else if (Math.Truncate(logBase) == logBase)
            {
                if (unit > 1)
                {
                    // A minor unit above 1 gives a step of its reciprocal: 2 gives 1, 1.5, 2, …
                    // 9.5 times each power.
                    step = 1 / unit;
                }
                else
                {
                    step = unit;
                }
            }
            bool first = true;
            for (double k = firstPower; k <= lastPower; k += 1)
            {
                double power = Math.Pow(logBase, k);
                int i = 0;
                while ((i * step) < (logBase - 1))
                {
                    double value = power * (1 + (i * step));
                    if (value >= min && value <= max)
                    {
                        if (first)
                        {
                            first = false;
                            ticks.Insert(0, value);
                            if (labels != null)
                            {
                                labels.Insert(0, FormatValue(value));
                            }
                        }
                        else
                        {
                            ticks.Add(value);
                            if (labels != null)
                            {
                                labels.Add(FormatValue(value));
                            }
                        }
                    }
                    i += increment;
                }
            }
            this.AddLimitLabels(ticks, labels);
        }

        /// <summary>
        /// Computes minor tick positions from the major ticks, skipping leading limit-label
        /// entries, and draws them. The major step is MajorUnit or the gap between the first two
        /// regular ticks. The minor step is MinorUnit or half the major step, and a step of 0 draws
        /// nothing. Date axes stepped by calendar units get midpoints or calendar minor dates. All
        /// others walk out from the first regular major tick to both limits, skipping exact major
        /// values, up to 1000 ticks.
        /// </summary>
        private void CalculateMinorTicks(IRenderEngine engine, List<double> majorTicks, bool vertical, bool nearSide, bool includeMajor)
        {
            int start = (hasMinLabel ? 1 : 0) + (hasMaxLabel ? 1 : 0);
            if ((majorTicks != null) && (majorTicks.Count > start))
            {
                double majorUnit = this.sourceAxis.MajorUnit;
                double majorStep = 0;
                if (double.IsNaN(majorUnit) || majorUnit <= 0)
                {
                    if (start + 1 < majorTicks.Count)
                    {
                        majorStep = majorTicks[start + 1] - majorTicks[start];
                    }
                }
                else
                {
                    majorStep = majorUnit;
                }
                var minorStep = ((double.IsNaN(this.sourceAxis.MinorUnit) || this.sourceAxis.MinorUnit <= 0) ? (majorStep * 0.5) : this.sourceAxis.MinorUnit);
                if (minorStep == 0)
                {
                    return;
                }
                List<double> ticks = new List<double>();
                if (this.isDate && !double.IsNaN(this.sourceAxis.MajorUnit) && this.sourceAxis.MajorUnit > 0 && this.sourceAxis.TimeUnit != TimeUnits.None)
                {
                    // Midpoint mode places a tick halfway between each pair of majors, plus one
                    // half a gap before the first and one after the last when inside the range.
                    // Majors on 1 January, 1 February and 1 March give ticks in mid-January and
                    // mid-February.
                    if ((double.IsNaN(this.sourceAxis.MinorUnit) || this.sourceAxis.MinorUnit <= 0) && start + 1 < majorTicks.Count)
                    {
                        var mid = (majorTicks[start + 1] - majorTicks[start]) / 2;
                        if (majorTicks[start] - mid > this.rangeMin)
                        {
                            ticks.Add(majorTicks[start] - mid);
                        }
                        start++;
                        for (; start < majorTicks.Count; start++)
                        {
                            mid = (majorTicks[start] + majorTicks[start - 1]) / 2;
                            ticks.Add(mid);
                        }
                        mid = (majorTicks[start - 1] - mid) + majorTicks[start - 1];
                        if (mid < this.rangeMax)
                        {
                            ticks.Add(mid);
                        }
                    }
                    else if ((this.sourceAxis.MinorUnit < this.sourceAxis.MajorUnit) && (this.sourceAxis.MinorUnit == ((int)this.sourceAxis.MinorUnit)))
                    {
                        // Integer minor units smaller than the major unit tick on calendar unit
                        // starts at that step, leaving out dates equal to a major tick.
                        var dt = DataUtils.FromOADate(this.rangeMin);
                        var dt2 = DataUtils.FromOADate(this.rangeMax);
                        var list2 = new List<DateTime>();
                        this.GenerateTimeUnitDates(this.sourceAxis.TimeUnit, dt, dt2, this.sourceAxis.MinorUnit, list2);
                        foreach (var time3 in list2)
                        {
                            var item = DataUtils.ToOADate(time3);
                            if (!majorTicks.Contains(item))
                            {
                                ticks.Add(item);
                            }
                        }
                    }
                    this.DrawMinorTicks(engine, ticks, vertical, nearSide);
                    return;
                }
                var first = double.NaN;
                if (majorTicks.Count > start)
                {
                    first = majorTicks[start];
                }
                else if (double.IsNaN(majorUnit))
                {
                    first = Math.Floor(this.rangeMin / minorStep) * minorStep;
                }
                else
                {
                    first = Math.Floor(this.rangeMin / majorUnit) * majorUnit;
                }
                // Walks down from the first regular major tick until reaching rangeMin, adding
                // values that are not major ticks.
                for (double t = first; t > this.rangeMin && ticks.Count < 1000d; t -= minorStep)
                {
                    if (majorTicks.IndexOf(t) == -1)
                    {
                        ticks.Add(t);
                    }
                }
                // Upward walk: majors 0, 20 and 40, a minor step of 10 and rangeMax 50 give 10 and
                // 30. 20 and 40 are skipped, and 50 is not below the limit.
                for (double t2 = first + minorStep; t2 < this.rangeMax && ticks.Count < 1000d; t2 += minorStep)
                {
                    if (majorTicks.IndexOf(t2) == -1)
                    {
                        ticks.Add(t2);
                    }
                    else if (includeMajor && !double.IsNaN(majorUnit) && t2 % majorUnit != 0)
                    {
                        // No duplication to MajorTickMarks
                        ticks.Add(t2);
                    }
                }
                this.DrawMinorTicks(engine, ticks, vertical, nearSide);
            }
        }
        /// <summary>
        /// Draws each minor tick in the axis style and, when the minor grid is on, a line across
        /// the plot in the MinorGrid style. Tick extents follow the major formula using
        /// MinorTickMarks. None draws no tick mark, but the grid line still appears. The stroke
        /// pattern is reset before each tick, since the previous grid line may have set a dash.
        /// </summary>
        private void DrawMinorTicks(IRenderEngine engine, List<double> ticks, bool vertical, bool nearSide)
        {
            double length = this.sourceAxis.TickLength;
            var dir = 1;
            var mark = this.sourceAxis.MinorTickMarks;
            var draw = true;
            if (mark == TickMark.Outside)
            {
                dir = 1;
            }
            else if (mark == TickMark.Inside)
            {
                dir = -1;
            }
            else if (mark == TickMark.Cross)
            {
                dir = 0;
            }
            else
            {
                draw = false;
            }
            var t1 = 0.5d * (dir - 1) * length;
            var t2 = 0.5 * (1 + dir) * length;
            int count = (ticks != null) ? ticks.Count : 0;
            var drawGrid = this.sourceAxis.MinorGrid;
            var plotRct = this.plotBounds;
            var majorTickStyle = ((IStyleProvider)this.sourceAxis).GetStyle(null);
            var minorTickStyle = ((IStyleProvider)this.sourceAxis).GetStyle("MinorGrid");
            for (int k = 0; k < count; k++)
            {
                if (vertical)
                {
                    var pos = this.Convert(ticks[k]);
                    if (draw)
                    {
                        engine.SetStrokePattern(null);
                        engine.SetStroke(majorTickStyle.Stroke);
                        engine.SetStrokeThickness(majorTickStyle.StrokeThickness);
                        if (nearSide)
                        {
                            engine.DrawLine(this.axisBounds.Right - t1, pos, this.axisBounds.Right - t2, pos);
                        }
                        else
                        {
                            engine.DrawLine(this.axisBounds.Left + t1, pos, this.axisBounds.Left + t2, pos);
                        }
                    }
                    if (drawGrid)
                    {
                        engine.SetStroke(minorTickStyle.Stroke);
                        engine.SetStrokeThickness(minorTickStyle.StrokeThickness);
                        engine.SetStrokePattern(minorTickStyle.StrokePattern);
                        engine.DrawLine(plotRct.Left, pos, plotRct.Right, pos);
                    }
                }
                else
                {
                    var pos = this.Convert(ticks[k]);
                    if (draw)
                    {
                        engine.SetStrokePattern(null);
                        engine.SetStroke(majorTickStyle.Stroke);
                        engine.SetStrokeThickness(majorTickStyle.StrokeThickness);
                        if (nearSide)
                        {
                            engine.DrawLine(pos, this.axisBounds.Top + t1, pos, this.axisBounds.Top + t2);
                        }
                        else
                        {
                            engine.DrawLine(pos, this.axisBounds.Bottom - t1, pos, this.axisBounds.Bottom - t2);
                        }
                    }
                    if (drawGrid)
                    {
                        engine.SetStroke(minorTickStyle.Stroke);
                        engine.SetStrokeThickness(minorTickStyle.StrokeThickness);
                        engine.SetStrokePattern(minorTickStyle.StrokePattern);
                        engine.DrawLine(pos, plotRct.Top, pos, plotRct.Bottom);
                    }
                }
            }
        }

        /// <summary>
        /// Draws a label at point with the given alignments and reports whether it appeared. In
        /// Trim mode with a wrap width it is shortened with an end ellipsis. In WordWrap mode it is
        /// wrapped. In None mode RenderText receives IsFree as a test, so a label overlapping
        /// earlier ones is not placed. A returned rectangle with zero width counts as not drawn.
        /// </summary>
        private bool DrawMeasuredLabel(IRenderEngine engine, double value, string text, _Point point, int hAlign, int vAlign, string fullText = null)
        {
            bool result = false;
            if (!string.IsNullOrEmpty(text))
            {
                _Rect _r;
                if (sourceAxis.OverlappingLabels == OverlappingLabels.Trim && wrapWidth > 0.0)
                {
                    if (string.IsNullOrEmpty(fullText))
                    {
                        fullText = text;
                    }
                    text = RenderUtils.Compact(engine, text, wrapWidth, EllipsisFormat.End);
                    _r = RenderUtils.RenderText(engine, text, point, hAlign, vAlign, this.VerticalText);
                }
                else if (sourceAxis.OverlappingLabels == OverlappingLabels.WordWrap && wrapWidth > 0.0)
                {
                    text = RenderUtils.Wrap(engine, text, wrapWidth, 0);
                    _r = RenderUtils.RenderText(engine, text, point, hAlign, vAlign, this.VerticalText);
                }
                else
                {
                    _r = sourceAxis.OverlappingLabels == OverlappingLabels.None
                        ? RenderUtils.RenderText(engine, text, point, hAlign, vAlign, null, null, (_Rect rect)
                            => this.IsFree(rect), this.VerticalText)
                        : RenderUtils.RenderText(engine, text, point, hAlign, vAlign, this.VerticalText);
                }
                if (_r.Width > 0)
                {
                    // The stored box is widened 2 pixels on each side, so later labels need that
                    // gap to count as free.
                    _r.Left -= 2;
                    _r.Width += 4;
                    labelBounds.Add(_r);
                    result = true;
                    // Shortened labels are recorded with their full text for HitTestLabels.
                    if (!string.IsNullOrEmpty(fullText) && fullText != text)
                    {
                        AddRectangle(fullText, _r);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Tells whether this axis's label at its start meets the other axis's minimum label. A
        /// near-side Y axis checks an X axis at Bottom or Auto; a far-side X axis checks a Y axis
        /// at Left or Auto. ChartOptionReader decides whether that other axis shows its minimum
        /// label.
        /// </summary>
        private bool IsCrossingLabel(bool vertical, bool nearSide)
        {
            var result = false;
            if (vertical)
            {
                IAxis axisX = this.sourceAxis.Chart.AxisX;
                if (nearSide && ((axisX.Position == Position.Bottom) || (axisX.Position == Position.Auto)))
                {
                    result = ChartOptionReader.ShowsLabelAtMin(axisX);
                }
            }
            else
            {
                IAxis axisY = this.sourceAxis.Chart.AxisY;
                if (!nearSide && ((axisY.Position == Position.Left) || (axisY.Position == Position.Auto)))
                {
                    result = ChartOptionReader.ShowsLabelAtMin(axisY);
                }
            }
            return result;
        }

        /// <summary>
        /// Linear scan over every label drawn so far, one intersection test per earlier label.
        /// </summary>
        private bool IsFree(_Rect rect)
        {
            int count = this.labelBounds.Count;
            for (int k = 0; k < count; k++)
            {
                if (this.labelBounds[k].Intersect(rect))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Reports whether consecutive text labels, spread over width by their value within the
        /// range, come closer than the current label's width plus 12 pixels. labelValues give
        /// positions only when their count matches the texts; otherwise indices are used. Ten
        /// labels for 0..9 over 300 pixels are 33.3 apart, so a 25-pixel label overlaps (33.3 &lt;
        /// 37).
        /// </summary>
        private bool LabelsOverlap(IRenderEngine engine, double width)
        {
            var labels = labelTexts;
            if (labels != null && labels.Count > 0)
            {
                int count = labels.Count;
                List<double> ticks = labelValues != null && labelValues.Count == count ? labelValues : null;
                double prevPos = 0d;
                for (int k = 0; k < count; k++)
                {
                    double value = ticks != null ? ticks[k] : k;
                    if (value >= this.rangeMin && value <= this.rangeMax)
                    {
                        double x = width * (value - this.rangeMin) / (this.rangeMax - this.rangeMin);
                        _Size size = engine.MeasureString(labels[k]);
                        if ((k > 0) && (Math.Abs(x - prevPos) < (size.Width + 12.0)))
                        {
                            return true;
                        }
                        prevPos = x;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Chooses the automatic major unit when MajorUnit is unset or not positive: a histogram
        /// bin width if there is one, else a nice step near the range divided by the label
        /// capacity. Range 100 has precision −1 and, with capacity 10, a unit of 10; NiceStep(20,
        /// 1, rounded) gives 20, which is kept. Range 500 has precision 2, both NiceStep tries come
        /// out below the unit 50, so NiceNumber(50) = 50 is used.
        /// </summary>
        private double CalculateMajorUnit()
        {
            var _tu = sourceAxis.MajorUnit;
            if (double.IsNaN(_tu) || (_tu <= 0.0))
            {
                double binWidth = this.GetHistogramBinWidth();
                if (!double.IsNaN(binWidth))
                {
                    _tu = binWidth;
                }
                else
                {
                    double range = ActualMax - ActualMin;
                    double e = this.GetPrecision(range);
                    double unit = range / this.GetMaxLabelCount(sourceAxis.AxisType == AxisType.Y, true);
                    _tu = this.NiceStep(2.0 * unit, -e, true);
                    if (_tu < unit)
                    {
                        _tu = this.NiceStep(unit, -e + 1.0, false);
                    }
                    if (_tu < unit)
                    {
                        _tu = this.NiceNumber(unit);
                    }
                }
            }
            return _tu;
        }

        /// <summary>
        /// Bin width only for the axis in the category direction, X unrotated or Y rotated. It
        /// takes the first histogram series' BinWidth when that series implements IHistogramSeries,
        /// else the chart's HistogramBinWidth option for histogram charts, else NaN.
        /// </summary>
        private double GetHistogramBinWidth()
        {
            var binWidth = double.NaN;
            if ((sourceAxis.AxisType == AxisType.X) ^ sourceAxis.Chart.IsRotated())
            {
                var series = sourceAxis.Chart.Series.FirstOrDefault(s => RenderUtils.IsHistogram(s.ChartType)) as IHistogramSeries;
                if (series != null)
                {
                    binWidth = series.BinWidth;
                }
                else if (sourceAxis.Chart.ChartType == C1.Chart.ChartType.Histogram)
                {
                    binWidth = ChartOptionReader.GetOption<double>(sourceAxis.Chart, "HistogramBinWidth", double.NaN);
                }
            }
            return binWidth;
        }

        /// <summary>
        /// Rounds the magnitude up to 1, 2, 5 or 10 times a power of ten: 37 gives 50 and 0.12
        /// gives 0.2; 0 stays 0, and the sign is dropped.
        /// </summary>
        private double NiceNumber(double value)
        {
            if (value == 0)
            {
                return value;
            }
            if (value < 0)
            {
                value = -value;
            }
            var i = Math.Floor(Math.Log10(value));
            var f = value / Math.Pow(10.0, i);
            var nice = 10.0;
            if (f <= 1.0)
            {
                nice = 1.0;
            }
            else if (f <= 2.0)
            {
                nice = 2.0;
            }
            else if (f <= 5.0)
            {
                nice = 5.0;
            }
            return nice * Math.Pow(10.0, i);
        }

        /// <summary>
        /// Number of labels of the last measured size that fit along the last laid-out axis. It is
        /// at least 1, at most 10 when limit is set, and 10 when either size is still zero. A
        /// 300-pixel axis with 45-pixel labels gives 6.
        /// </summary>
        private double GetMaxLabelCount(bool vertical, bool limit = true)
        {
            double d = vertical ? annoSize.Height : annoSize.Width;
            double d2 = vertical ? axisBounds.Height : axisBounds.Width;
            if ((d > 0) && (d2 > 0))
            {
                double count = Math.Floor(d2 / d);
                if (count <= 0)
                {
                    count = 1;
                }
                if (!limit)
                {
                    return count;
                }
                return Math.Min(count, 10);
            }
            return 10;
        }

        /// <summary>
        /// Returns the exponent used for rounding and step choice: 500 gives 2, 100 gives −1 and
        /// 0.05 gives 3; non-positive and NaN values give 0.
        /// </summary>
        private double GetPrecision(double value)
        {
            if (value <= 0.0 || double.IsNaN(value))
            {
                return 0d;
            }

            var x = Math.Log10(value);
            double exponent;
            if (x >= 0d)
            {
                exponent = Math.Floor(x);
            }
            else
            {
                exponent = Math.Ceiling(x);
            }

            if (value / Math.Pow(10d, exponent) < 3d)
            {
                exponent = -exponent + 1;
                if (value / Math.Pow(10d, exponent) < 3.0)
                {
                    exponent += 1;
                }
            }
            return exponent;
        }

        /// <summary>
        /// Picks a step from the fraction value / 10^exponent and scales it back by 10^exponent.
        /// Rounding mode picks 1, 2, 4, 5 or 10 using the thresholds 1.5, 3, 4.5 and 7; otherwise
        /// the fraction rounds up to 1, 2, 5 or 10. A fraction of 4 gives 4 when rounding and 5
        /// otherwise.
        /// </summary>
        private double NiceStep(double value, double exponent, bool round)
        {
            if (value == 0.0)
            {
                return value;
            }
            if (value < 0.0)
            {
                value = -value;
            }
            var fraction = value / Math.Pow(10.0, exponent);
            var nice = 10.0;
            if (round)
            {
                if (fraction < 1.5)
                {
                    nice = 1.0;
                }
                else if (fraction < 3.0)
                {
                    nice = 2.0;
                }
                else if (fraction < 4.5)
                {
                    nice = 4.0;
                }
                else if (fraction < 7.0)
                {
                    nice = 5.0;
                }
            }
            else if (fraction <= 1.0)
            {
                nice = 1.0;
            }
            else if (fraction <= 2.0)
            {
                nice = 2.0;
            }
            else if (fraction <= 5.0)
            {
                nice = 5.0;
            }
            return nice * Math.Pow(10.0, exponent);
        }

        private bool IsPolarAngular()
        {
            // Only the X axis of a polar radar chart measures angles.
            return (this.sourceAxis.AxisType == AxisType.X) && (this.sourceAxis.Chart is IRadarChart) && ((IRadarChart)this.sourceAxis.Chart).IsPolar;
        }

        public void SetCustomConversion(Func<double, double, double, double> convert, Func<double, double, double, double> convertBack)
        {
            // The pair takes effect for Convert at the next UpdateConversion, which Layout runs;
            // ConvertBack uses the inverse at once.
            this.customConvert = convert;
            this.customConvertBack = convertBack;
        }

        public List<double> GetValues()
        {
            // Returns the index positions 0..n−1 when the texts have no values; otherwise it
            // returns the internal labelValues list itself.
            if (labelValues.Count == 0 && labelTexts.Count > 0)
            {
                var al = new List<double>();
                for (int k = 0; k < labelTexts.Count; k++)
                {
                    al.Add(k);
                }
                return al;
            }
            return labelValues;
        }

        private double ConvertCustom(double value)
        {
            // Passes the axis start and end pixels for X, but the start and the height for Y.
            // Reversed axes mirror the result: Left 0, Right 200 and a custom result of 50 give
            // 150.
            if (this.sourceAxis.AxisType == AxisType.X)
            {
                if (this.sourceAxis.Reversed)
                {
                    return (axisBounds.Right - (customConvert(value, axisBounds.Left, axisBounds.Right) - axisBounds.Left));
                }
                return customConvert(value, axisBounds.Left, axisBounds.Right);
            }
            if (this.sourceAxis.Reversed)
            {
                return (axisBounds.Bottom - (this.customConvert(value, axisBounds.Top, axisBounds.Height) - axisBounds.Top));
            }
            return this.customConvert(value, axisBounds.Top, axisBounds.Height);
        }

        /// <summary>
        /// Builds labels from items. An "x,y" binding reads x as a number or date and y as a
        /// string, skipping items where either does not fit. Without a binding, or when the items
        /// are a string list, each item's text is keyed by its index. The result is cached until
        /// the items or binding reference changes, so a collection edited in place keeps its old
        /// labels. Empty results return null.
        /// </summary>
        private Dictionary<double, string> GetBoundLabels(IEnumerable items, string binding)
        {
            if (this.boundItems != items || this.boundPath != binding)
            {
                this.boundPath = binding;
                this.boundItems = items;
                this.boundLabels = null;
                if (items != null)
                {
                    var p = binding;
                    var hasCaptions = items is IList<string>;
                    if (!string.IsNullOrEmpty(p) && !hasCaptions)
                    {
                        var parts = p.Split(',');
                        // A binding with fewer than two parts yields no labels.
                        if (parts.Length >= 2)
                        {
                            if (boundLabels == null)
                            {
                                boundLabels = new Dictionary<double, string>();
                            }
                            var xPart = parts[0];
                            var yPart = parts[1];
                            foreach (var item in items)
                            {
                                var xObj = DataUtils.GetValue(item, xPart);
                                if (xObj is DateTime)
                                {
                                    xObj = DataUtils.ToOADate((DateTime)xObj);
                                }
                                if (xObj is double || xObj is float || xObj is int || xObj is long || xObj is short)
                                {
                                    var yObj = DataUtils.GetValue(item, yPart) as string;
                                    if (yObj != null)
                                    {
                                        // A later item with the same x value replaces the earlier label.
                                        boundLabels[System.Convert.ToDouble(xObj)] = yObj;
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        if (boundLabels == null)
                        {
                            boundLabels = new Dictionary<double, string>();
                        }
                        var i = 0;
                        foreach (var item in items)
                        {
                            boundLabels.Add(i++, item.ToString());
                        }
                    }
                }
            }
            if (boundLabels != null && boundLabels.Count > 0)
            {
                return boundLabels;
            }
            return null;
        }

        public Dictionary<double, string> CustomLabels
        {
            get
            {
                // Explicitly assigned labels win over labels bound from ItemsSource and Binding.
                if (customLabels != null)
                {
                    return customLabels;
                }
                return GetBoundLabels(sourceAxis.ItemsSource, sourceAxis.Binding);
            }
            set { customLabels = value; }
        }

        public int HitTest(double x, double y)
        {
            // Returns the index in indicatorBounds of the marker containing the point, or −1. Null
            // entries for unmarked levels are skipped but still count in the index; for provider
            // groups, index 0 is level 1.
            if (indicatorBounds == null || indicatorBounds.Count <= 0) return -1;

            for (int i = 0; i < indicatorBounds.Count; i++)
            {
                if (indicatorBounds[i] == null) continue;

                var r = indicatorBounds[i].Value;
                if (r.Contains(x, y))
                {
                    return i;
                }
            }
            return -1;
        }


        private bool VerticalText
        {
            get { return verticalText; }
            set { verticalText = value; }
        }

        private double ActualTitleAngle
        {
            get
            {
                // NaN without IAxis2, which callers read as the default orientation.
                if (sourceAxis2 == null)
                {
                    return double.NaN;
                }
                return sourceAxis2.TitleAngle;
            }
        }

        public AxisLabel HitTestLabels(double x, double y)
        {
            // Returns the first shortened label whose box contains the point, so callers can show
            // its full text; null if there is none.
            AxisLabel result = null;
            foreach (AxisLabel label in trimmedLabels)
            {
                if (label.Rect.Contains(x, y))
                {
                    result = label;
                    break;
                }
            }
            return result;
        }

        private void ClearLabels()
        {
            trimmedLabels.Clear();
        }

        private void AddRectangle(string label, _Rect rect)
        {
            trimmedLabels.Add(new AxisLabel
            {
                Label = label,
                Rect = rect
            });
        }
    }
}
