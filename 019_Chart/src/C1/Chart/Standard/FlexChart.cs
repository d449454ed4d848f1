using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Reflection;

namespace C1.Chart.Standard
{
	/// <summary>
	/// Represents a Flex Cartesian chart control. 
	/// </summary>
	/// <remarks>
	/// The Flex Cartesian chart allows you to represent data values over a category based scale. 
	/// It can also be used to show XY or bubble charts, where points are placed
	/// according to their values in a Cartesian plane.
	/// </remarks>
    public class FlexChart : FlexChartBase, IChart
    {
        private DataLabel _DataLabel;
        /// <summary>
        /// By default only the X axis draws its axis line and only the Y axis draws major
        /// gridlines.
        /// </summary>
        private Axis _AxisX = new Axis { AxisType = AxisType.X, AxisLine = true };
        private Axis _AxisY = new Axis { AxisType = AxisType.Y, MajorGrid = true };
        private ObservableCollection<ISeries> _Series = new ObservableCollection<ISeries>();
        private ChartOptions _Options = new ChartOptions();

        /// <summary>
        /// Initializes a new instance of the <see cref="FlexChart"/> class.
        /// </summary>
        public FlexChart()
        {
            _DataLabel = new DataLabel(this);

            // Both axes point back to this chart before any series is added.
            _AxisX.Chart = _AxisY.Chart = this;
            // On any collection change, Clear included, every series still in the collection is
            // given this chart again. The Series setter adds items one at a time, so n items
            // trigger n passes.
            _Series.CollectionChanged += (s, e) =>
            {
                foreach (ISeries series in _Series)
                    series.Chart = this;
            };
        }

        /// <summary>
        /// Gets or sets a string that contains a comma-separated list of properties from the bound
        /// object to use as <b>Y</b> values for the chart. 
        /// </summary>
        /// <remarks>
        ///  By default, all data based series will point to the same <see cref="Binding"/> property,
        ///  which may be used to plot multiple data series from multiple location in the same part of the chart.
        ///  
        ///  Each data series may split the binding into arrays from their <see cref="Series.BindingX"/> and 
        ///  <see cref="Series.Binding"/> properties, allowing them to override this
        ///  base chart binding to plot their values.
        ///  
        ///  Furthermore, the data series may provide their own data provider with its <see cref="Series.DataSource"/>
        ///  property.
        /// </remarks>
        public string Binding { get; set; }

        /// <summary>
        /// Gets or sets a string that contains a comma-separated list of properties from the bound
        /// object to use as <b>X</b> values for the chart. 
        /// </summary>
        /// <remarks>
        /// Note that this property may be overridden by each individual data series, which
        /// may provide their own custom <see cref="Series.BindingX"/> property.
        /// </remarks>
        public string BindingX { get; set; }

        /// <summary>
        /// Gets or sets the data source for the chart.
        /// </summary>
        /// <remarks>
        ///  By default, all data based series will point to the same <see cref="DataSource"/> property,
        ///  which may be used to plot multiple data series from multiple location in the same part of the chart.
        ///  
        ///  Each data series may split the binding into arrays from their <see cref="Series.BindingX"/> and 
        ///  <see cref="Series.Binding"/> properties, allowing them to override this
        ///  base chart binding to plot their values.
        ///  
        ///  Furthermore, the data series may provide their own data provider with its <see cref="Series.DataSource"/>
        ///  property.</remarks>
        public object DataSource { get; set; }

        /// <summary>
        /// Gets or sets the general chart type.
        /// </summary>
        /// <remarks>
        ///  The chart type is applied to all series. If you need to set the
        ///  chart type for individual series, use the <see cref="Series.ChartType">
        ///  Series.ChartType</see> property instead.
        /// </remarks>
        public ChartType ChartType { get; set; }

        /// <summary>
        /// Gets or sets the stacking behavior used when charting multiple series in a single chart.
        /// </summary>
        public Stacking Stacking { get; set; }

        /// <summary>
        /// Gets or sets whether to render the chart axes in a rotated position,
        /// where the <see cref="AxisX"/> points vertically and the <see cref="AxisY"/> is rendered
        /// horizontally.
        /// </summary>
        /// <remarks>
        ///  When the chart is rendered rotated, some properties will be have their X and Y
        ///  coordinates swapped for rendering. This is the case, for example, for the
        ///  <see cref="DataLabel.Position"/> enumeration.
        /// </remarks>
        public bool Rotated { get; set; }

        /// <summary>
        /// Additional chart options.
        /// </summary>
        public ChartOptions Options
        {
            get
            {
                return _Options;
            }
        }

        /// <summary>
        /// Gets the X axis.
        /// </summary>
        public Axis AxisX
        {
            get
            {
                return _AxisX;
            }
        }
        /// <summary>
        /// Gets the Y axis.
        /// </summary>
        public Axis AxisY
        {
            get
            {
                return _AxisY;
            }
        }

        /// <summary>
        /// Gets the data labels used to label data points in all series.
        /// </summary>
        public IDataLabel DataLabel
        {
            get
            {
                return _DataLabel;
            }
        }

        /// <summary>
        /// Gets the collection of <see cref="ISeries"/> objects stored in the chart object.
        /// </summary>
        public IList<ISeries> Series
        {
            get
            {
                return _Series;
            }
            set
            {
                // Setting the list replaces the whole contents. A null value just clears it, and
                // items that are not the concrete Series class are skipped.
                _Series.Clear();
                if (value != null)
                {
                    foreach (var ser in value)
                    {
                        var series = ser as Series;
                        if (series != null)
                            _Series.Add(series);
                    }
                }
            }
        }

        /// <summary>
        /// Gets the selected series in <see cref="FlexChartBase.SelectionMode"/>.
        /// </summary>
        public ISeries SelectedSeries
        {
            // This always returns null.
            get { return null; }
        }

        ISeries IChart.CreateSeries()
        {
            // Series created through the interface are always plain Series.
            return new Series();
        }

        List<IAxis> IChart.GetAxes()
        {
            // A new list is built on every call, so changing it does not change the axes.
            return new List<IAxis>()
            {
                AxisX,
                AxisY
            };
        }

        object IChart.GetOption(string name)
        {
            // Keys are the ChartOptions property names, taken with nameof, so renaming a property
            // also renames its key. Value-type options come back boxed.
            switch (name)
            {
                case nameof(Options.ClusterSize): return Options.ClusterSize;
                case nameof(Options.InterpolateNulls): return Options.InterpolateNulls;
                case nameof(Options.BubbleMinSize): return Options.BubbleMinSize;
                case nameof(Options.BubbleMaxSize): return Options.BubbleMaxSize;
                case nameof(Options.FunnelNeckWidth): return Options.FunnelNeckWidth;
                case nameof(Options.FunnelNeckHeight): return Options.FunnelNeckHeight;
                case nameof(Options.FunnelType): return Options.FunnelType;
                case nameof(Options.HistogramCumulativeMode): return Options.HistogramCumulativeMode;
                case nameof(Options.HistogramBinWidth): return Options.HistogramBinWidth;
                case nameof(Options.HistogramNormalCurve): return Options.HistogramNormalCurve;
                case nameof(Options.HistogramAppearance): return Options.HistogramAppearance;
            }

            // An unknown option name returns null.
            return null;
        }

        IList<IPlotArea> IChart.GetPlotAreas()
        {
            // A Cartesian chart reports no extra plot areas.
            return new List<IPlotArea>();
        }

		_Margin IChart.GetPlotMargin()
		{
			// Every side is NaN, not zero.
			return new _Margin() { Bottom = double.NaN, Left = double.NaN, Right = double.NaN, Top = double.NaN };
		}

		/// <summary>
		/// Gets or sets the plot area rectangle.
		/// </summary>
		public _Rect PlotRect { get; set; }

		_Rect IChart.GetPlotRect()
		{
			return PlotRect;
		}

		/// <summary>
		/// Returns list of x-items, which is built from the data bound to this control.
		/// </summary>
		/// <returns>Returns null if no data source or x-binding is set.</returns>
		List<object> IChart.GetXItems()
        {
            return BuildXItems();
        }

        /// <summary>
        /// The reference series is the first one whose axes are both the chart's axes, or both
        /// null. The data source is the chart's own, else the first series that has one. The X
        /// binding is the chart's, else the reference series'. The result is null unless both a
        /// source and a binding exist. It is an empty list when the source is neither IEnumerable
        /// nor IListSource.
        /// </summary>
        internal List<object> BuildXItems()
        {
            List<object> items = null;

            // assuming that all series will be under the same data set, may not be the case but
            // just go for it for now
            ISeries serRef = null;
            foreach (ISeries s in Series)
            {
                if (s.AxisX == AxisX && s.AxisY == AxisY)
                {
                    serRef = s;
                    break;
                }
                else if (s.AxisX == null && s.AxisY == null)
                {
                    serRef = s;
                    break;
                }
            }

            object binding = DataSource;
            if (binding == null)
            {
                foreach (ISeries s in Series)
                {
                    if (s.DataSource != null)
                    {
                        binding = s.DataSource;
                        break;
                    }
                }
            }

            string ext = BindingX;
            if (string.IsNullOrEmpty(ext) && serRef != null)
            {
                ext = serRef.BindingX;
            }

            if (binding != null && !string.IsNullOrEmpty(ext))
            {
                items = new List<object>();
                IEnumerable src = (binding as IEnumerable) ?? ((binding as IListSource)?.GetList());
                if (src != null)
                {
                    foreach (var o in src)
                    {
                        object val = null;
                        if (o is DataRowView row)
                        {
                            try
                            {
                                // A DataRowView without the column gives null for that item
                                // instead of throwing, so the item count still matches the rows.
                                val = row[ext];
                            }
                            catch
                            {
                                val = null;
                            }
                        }
                        else
                        {
                            // XML data binding returns a hard-typed object, so we need to use properties reflection for those.
                            PropertyInfo pi = o.GetType().GetProperty(ext);
                            if (pi != null)
                            {
                                val = pi.GetValue(o, null);
                            }
                            else
                            {
                                // Query bindings in Web API are structured differently.
                                val = DataUtils.GetValue(o, ext);
                            }
                        }
                        // Only int, float and decimal become double, so an int 3 becomes 3.0.
                        // Types such as long, DateTime or string are kept as they are.
                        if (val is int || val is float || val is decimal)
                        {
                            val = Convert.ToDouble(val);
                        }

                        items.Add(val);
                    }
                }

                // Workaround for Waterfall Chart - set Total item as last to avoid it's grouping.
                IWaterfall waterfall = Series.FirstOrDefault(s => s is IWaterfall) as IWaterfall;
                if (waterfall != null)
                {
                    waterfall.UpdateXItems(items);
                }

                // Workaround for Box and Whisker - move X item to make "impossible" range to avoid items grouping
                IBoxWhisker boxWhisker = Series.FirstOrDefault(s => s is IBoxWhisker) as IBoxWhisker;
                if (boxWhisker != null)
                {
                    // The box-and-whisker series returns a replacement list, so items is
                    // reassigned.
                    items = boxWhisker.UpdateXItems(items);
                }
            }

            return items;
        }

        bool IChart.IsRotated()
        {
            // For Bar charts the Rotated flag is inverted. Bar with Rotated false reports rotated,
            // and Bar with Rotated true reports not rotated.
            if (ChartType == ChartType.Bar)
            {
                return !Rotated;
            }
            return Rotated;
        }

        void IChart.OnLabelRendered(IRenderEngine engine, string text, ISeries series, int pointIndex, double x, double y)
        {
        }

        bool IChart.OnLabelRendering(IRenderEngine engine, ref string text, ISeries series, int pointIndex, ref double x, ref double y)
        {
            // Returning true renders every label with its text and position unchanged.
            return true;
        }

        void IChart.OnRenderingData(IRenderEngine engine)
        {

        }

        IAxis IChart.AxisX => AxisX;

        IAxis IChart.AxisY => AxisY;
    }
}
