using System;
using System.Collections;
using System.Collections.Generic;

namespace C1.Chart.Standard
{
    /// <summary>
    /// Represents a chart axis.
    /// </summary>
    public class Axis : IAxis, IStyleProvider
    {
        /// <summary>
        /// Scale, layout and drawing are delegated to this renderer. It is created once per axis
        /// and never replaced.
        /// </summary>
        AxisRenderer _axis;
        /// <summary>
        /// Initializes new instance of Axis.
        /// </summary>
        public Axis()
        {
            _axis = new AxisRenderer(this);
        }
        /// <summary>
        /// The style objects are created once and exposed without setters. SetStyle loads values
        /// into them, so references handed out earlier stay valid.
        /// </summary>
        ChartStyle _style = new ChartStyle();
        /// <summary>
        /// Gets or sets the style of the labels, header and the axis line.
        /// </summary>
        public ChartStyle Style { get { return _style; } }

        ChartStyle _majorGridStyle = new ChartStyle();
        /// <summary>
        /// Gets or sets the style of the major grid lines.
        /// </summary>
        public ChartStyle MajorGridStyle { get { return _majorGridStyle; } }

        ChartStyle _minorGridStyle = new ChartStyle();
        /// <summary>
        /// Gets or sets the style of the minor grid lines.
        /// </summary>
        public ChartStyle MinorGridStyle { get { return _minorGridStyle; } }

        ChartStyle _titleStyle = new ChartStyle();
        /// <summary>
        /// Gets or sets the style of the title of the axis.
        /// </summary>
        public ChartStyle TitleStyle { get { return _titleStyle; } }
        /// <summary>
        /// Gets or sets the position of the axis.
        /// </summary>
        public Position Position { get; set; } = Position.Auto;

        /// <summary>
        /// Gets the kind of the axis, either category or value axis.
        /// </summary>
        public AxisType AxisType { get; internal set; }

        /// <summary>
        /// Gets or sets whether the scale should be reversed.
        /// </summary>
        public bool Reversed { get; set; }

        /// <summary>
        /// Gets or sets the value it the other axis where the axis should cross.
        /// </summary>
        public double Origin { get; set; } = double.NaN;

        /// <summary>
        /// Gets or sets whether the axis labels should be shown.
        /// </summary>
        public bool Labels { get; set; } = true;

        /// <summary>
        /// Gets or sets whether the major grid lines should be shown.
        /// </summary>
        public bool MajorGrid { get; set; }

        /// <summary>
        /// Gets or sets the type of the major ticks.
        /// </summary>
        public TickMark MajorTickMarks { get; set; } = TickMark.Outside;

        /// <summary>
        /// Gets or sets the spacing of the major tick marks.
        /// </summary>
        public double MajorUnit { get; set; } = double.NaN;

        /// <summary>
        /// Gets or sets the type of the minor ticks.
        /// </summary>
        public TickMark MinorTickMarks { get; set; }

        /// <summary>
        /// Gets or sets the spacing of the minor tick marks.
        /// </summary>
        public double MinorUnit { get; set; } = double.NaN;

        /// <summary>
        /// Gets or sets whether the minor grid lines should be shown.
        /// </summary>
        public bool MinorGrid { get; set; }

        /// <summary>
        /// Gets or sets whether the axis line should be shown.
        /// </summary>
        public bool AxisLine { get; set; }

        /// <summary>
        /// Gets or sets the alignment of the labels to the ticks.
        /// </summary>
        public AxisLabelAlignment LabelAlignment { get; set; }

        /// <summary>
        /// Gets or sets base for the logarithmic scale (for logarithmic axes).
        /// </summary>
        public double LogBase { get; set; } = double.NaN;

        /// <summary>
        /// Gets or sets the minimum value of the axis for manual scale.
        /// </summary>
        public double Min { get; set; } = double.NaN;

        /// <summary>
        /// Gets or sets the maximum value of the axis.
        /// </summary>
        public double Max { get; set; } = double.NaN;

        /// <summary>
        /// Gets or sets the angle by which axis labels are rotated.
        /// </summary>
        public double LabelAngle { get; set; }

        /// <summary>
        /// Gets or sets the numeric or time format of the axis labels.
        /// </summary>
        public string Format { get; set; }

        /// <summary>
        /// Gets or sets the title of the axis.
        /// </summary>
        public string Title { get; set; }

        /// <summary>
        /// Gets or sets how the axis should behave if the labels overlap, i.e. if there is not enough space available to show all of them.
        /// </summary>
        public OverlappingLabels OverlappingLabels { get; set; }

        /// <summary>
        /// Gets or sets the number of lines in the layout of labels.
        /// </summary>
        public int StaggeredLines { get; set; } = 1;

        /// <summary>
        /// Gets or sets the length of the ticks in pixels.
        /// </summary>
        public int TickLength { get; set; } = 4;

        // IAxis implementation
        ///<inheritdoc />
        public _Size AnnoSize
        {
            // The annotation size is stored on the renderer, not on this object.
            get
            {
                return _axis.AnnoSize;
            }

            set
            {
                _axis.AnnoSize = value;
            }
        }
        ///<inheritdoc />
        public bool HasOrigin { get; set; }

        ///<inheritdoc />
        public _Size DesiredSize { get; set; }

        ///<inheritdoc />
        public IChart Chart { get; set; }

        ///<inheritdoc />
        public _Rect Rect { get { return _axis.AxisRect; } }

        ///<inheritdoc />
        public Dictionary<double, string> CustomLabels { get; set; }

        ///<inheritdoc />
        public IEnumerable ItemsSource { get; set; }

        ///<inheritdoc />
        public string Binding { get; set; }

        #region Multi-Axis

        /// <summary>
        /// Name of PlotArea this axis belongs to
        /// </summary>
        public string PlotAreaName { get; set; }

        #endregion

        ///<inheritdoc />
        public string GroupNames { get; set; }

        ///<inheritdoc />
        public string GroupItemsPath { get; set; }

        ///<inheritdoc />
        public AxisGroupSeparator GroupSeparator { get; set; }

        ///<inheritdoc />
        public IAxisGroupProvider GroupProvider { get; set; }

        ///<inheritdoc />
        public AxisLabelAlignment GroupTitleAlignment { get; set; }

        ///<inheritdoc />
        public int GroupVisibilityLevel { get; set; }

        ///<inheritdoc />
        public bool LabelMin { get; set; }

        ///<inheritdoc />
        public bool LabelMax { get; set; }

        ///<inheritdoc />
        public TimeUnits TimeUnit { get; set; }

        ///<inheritdoc />
        public double Convert(double val)
        {
            return _axis.Convert(val);
        }

        ///<inheritdoc />
        public double ConvertBack(double val)
        {
            return _axis.ConvertBack(val);
        }

        ///<inheritdoc />
        public string FormatValue(double value)
        {
            return _axis.FormatValue(value);
        }
        ///<inheritdoc />
        public _Style GetGroupStyle()
        {
            // Group styles are not kept. This always returns null, and SetGroupStyle throws.
            return null;
        }
        ///<inheritdoc />
        public double GetHeight(IRenderEngine engine, double maxWidth)
        {
            return _axis.GetHeight(engine, maxWidth);
        }
        ///<inheritdoc />
        public double GetMax()
        {
            // These are the limits the renderer last computed in UpdateActualLimits, not the Min
            // and Max properties, which default to NaN.
            return _axis.ActualMax;
        }

        ///<inheritdoc />
        public double GetMin()
        {
            return _axis.ActualMin;
        }
        ///<inheritdoc />
        public _Style GetStyle(string name = null)
        {
            // Each part's own style is combined with the axis Style and then with the chart's
            // style. Names other than MajorGrid, MinorGrid, Title and null get the axis Style
            // alone, without the chart style.
            _Style style = null;
            // Chart must be assigned before styles are requested. A null Chart throws
            // NullReferenceException.
            _Style chartStyle = Chart.GetStyle();
            style = Style.ToStyle();
            if (name == "MajorGrid")
            {
                var styleProperty = MajorGridStyle.ToStyle().Combine(style);
                // When neither the grid nor the axis sets a stroke, and the chart stroke is an int
                // ARGB value, the grid uses the chart colour with alpha forced to 64. For example,
                // opaque black 0xFF000000 becomes 0x40000000, about 25% opacity.
                if (styleProperty.Stroke == null && style.Stroke == null && chartStyle.Stroke is int m)
                {
                    var color = System.Drawing.Color.FromArgb(m);
                    styleProperty.Stroke = System.Drawing.Color.FromArgb(64, color).ToArgb();
                }
                style = styleProperty.Combine(chartStyle);
            }
            else if (name == "MinorGrid")
            {
                // Minor grid lines get no derived faint stroke. Without a stroke of their own they
                // fall back to the axis and chart strokes.
                style = MinorGridStyle.ToStyle().Combine(style).Combine(Chart.GetStyle());
            }
            else if (name == "Title")
            {
                style = TitleStyle.ToStyle().Combine(style).Combine(Chart.GetStyle());
            }
            else if (name == null)
            {
                style = style.Combine(Chart.GetStyle());
            }
            return style;
        }

        ///<inheritdoc />
        public List<double> GetValues()
        {
            return _axis.GetValues();
        }

        ///<inheritdoc />
        public void Layout(_Rect axisRect, _Rect plotRect)
        {
            _axis.Layout(axisRect, plotRect);
        }
        ///<inheritdoc />
        public void Render(IRenderEngine engine)
        {
            _axis.Render(engine, 0);
        }
        ///<inheritdoc />
        public void RenderPolar(IRenderEngine engine, IRadarChart radarChart)
        {
            _axis.RenderPolar(engine, radarChart);
        }
        ///<inheritdoc />
        public void SetChartType(ChartType? type)
        {
            // The unsupported IAxis operations throw NotSupportedException instead of being
            // ignored.
            throw new NotSupportedException();
        }

        ///<inheritdoc />
        public void SetCustomConversion(Func<double, double, double, double> convert, Func<double, double, double, double> convertBack)
        {
            throw new NotSupportedException();
        }

        ///<inheritdoc />
        public void SetGroupStyle(_Style style)
        {
            throw new NotSupportedException();
        }
        ///<inheritdoc />
        public void SetStyle(_Style style, string name)
        {
            // Only names starting with "_" are accepted, and null or any other name throws. These
            // keys differ from the names GetStyle takes: "_MajorGrid" here, "MajorGrid" there.
            if (name != null && name.StartsWith("_"))
            {
                if (style == null)
                {
                    // A null style loads an empty style, which resets the target instead of
                    // leaving it unchanged.
                    style = new _Style();
                }
                if (name == "_MajorGrid")
                {
                    MajorGridStyle.ApplyStyle(style);
                }
                else if (name == "_MinorGrid")
                {
                    MinorGridStyle.ApplyStyle(style);
                }
                else if (name == "_Title")
                {
                    TitleStyle.ApplyStyle(style);
                }
                else if (name == "_")
                {
                    // An unrecognised name that starts with "_" is ignored without error.
                    Style.ApplyStyle(style);
                }
            }
            else
            {
                throw new NotSupportedException();
            }
        }

        ///<inheritdoc />
        public void UpdateActualLimits(DataType? dataType, double dataMin, double dataMax, List<string> labels = null, List<double> values = null)
        {
            // Results are kept by the renderer and read back through GetMin, GetMax and GetValues.
            _axis.UpdateActualLimits(dataType, dataMin, dataMax, labels, values);
        }

    }
}
