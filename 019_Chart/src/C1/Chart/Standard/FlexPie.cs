using System.Collections.Generic;
using System.Collections;
using System.ComponentModel;
using System.Linq;

namespace C1.Chart.Standard
{
    /// <summary>
    /// Represents a parameter for pie chart slice.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public sealed class FlexPieSlice : INotifyPropertyChanged
    {
        private string _Name;
        private double _Value;

        /// <summary>
        /// Initializes a new instance of the <see cref="FlexPieSlice"/> class.
        /// </summary>
        public FlexPieSlice()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FlexPieSlice"/> class.
        /// </summary>
        public FlexPieSlice(double value, string name)
        {
            _Name = name;
            _Value = value;
        }

        /// <summary>
        /// Gets or sets the label for the slice.
        /// </summary>
        [DefaultValue(null)]
        public string Name
        {
            get
            {
                return _Name;
            }
            set
            {
                // PropertyChanged is raised only when the value actually changes. Strings are
                // compared by value.
                if (_Name != value)
                {
                    _Name = value;
                    OnPropertyChanged("Name");
                }
            }
        }

        /// <summary>
        /// Gets or sets the value of the slice.
        /// </summary>
        [DefaultValue(0d)]
        public double Value
        {
            get
            {
                return _Value;
            }
            set
            {
                // NaN never equals NaN, so assigning NaN over NaN raises PropertyChanged every
                // time.
                if (_Value != value)
                {
                    _Value = value;
                    OnPropertyChanged("Value");
                }
            }
        }

        #region INotifyPropertyChanged

        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion
    }

	/// <summary>
	/// Represents a Flex Pie control. 
	/// </summary>
    public class FlexPie : FlexChartBase, IMultiPieChart, IPieChart
    {
        private PieDataLabel _DataLabel;

        /// <summary>
        /// _Values holds the first level's values. _Labels is shared by all levels and is rewritten
        /// by BindValue.
        /// </summary>
        double[] _Values;
        string[] _Labels;
        int _NGroups = 0;
        List<double[]> _MultiValues = new List<double[]>();
        List<string> _MultiLabels = new List<string>();

        /// <summary>
        /// Initializes a new instance of the <see cref="FlexPie"/> class.
        /// </summary>
        public FlexPie()
        {
            _DataLabel = new PieDataLabel(this);
        }

        /// <summary>
        /// Gets or sets a string that contains a comma-separated list of properties from the
        /// bound object to use as <b>Y</b> values for the chart. 
        /// </summary>
        /// <remarks>Setting more than one property creates a multiple level pie chart,
        /// one level for each property.</remarks>
        public string Binding { get; set; } = "";
        /// <summary>
        /// Gets or sets a string that contains a comma-separated list of properties from the
        /// bound object to use as names for each slice, as well as the labels
        /// displayed for each piece of the chart. 
        /// </summary>
        /// <remarks>
        /// The content of the string is used to display the legend of the pies, item
        /// by item.
        /// </remarks>
        public string BindingName { get; set; } = "";

        /// <summary>
        /// Gets or sets the position where the selected element is displayed.
        /// </summary>
        /// <example>
        /// This sample sets the selected element to be displayed at the centter.
        /// <code>
        /// this._FlexPie.SelectedItemPosition = Position.Center;
        /// </code>
        /// </example>
        public Position SelectedItemPosition { get; set; } = Position.Auto;

        /// <summary>
        /// Gets or sets the data source for a FlexPie. 
        /// </summary>
        public object DataSource { get; set; }

        /// <summary>
        /// Gets or sets the start angle for the pie.
        /// </summary>
        /// <remarks>
        /// The default value for the property is 0.0.
        /// </remarks>
        public double StartAngle { get; set; }

        /// <summary>
        /// Gets or sets the inner radius ratio for the pie. 
        /// </summary>
        /// <remarks>Can be set to a value between 0 and 1.</remarks>
        public double InnerRadius { get; set; }

        /// <summary>
        /// Gets or sets the offset ratio between the pie center and its radius.
        /// </summary>
        /// <remarks>Can be set to a value between 0 and 1. Note if set to non-zero
        /// the chart will be rendered 'recentered', showing some blank space, since the
        /// graph will be displaced towards the 'false center', accordingly to the
        /// value of the offset.</remarks>
        public double Offset { get; set; }

        /// <summary>
        /// Gets or sets whether the pie is reversed, placing the data series slices in
        /// the opposite order (counter-clockwise vs clockwise)
        /// </summary>
        public bool Reversed { get; set; }

        /// <summary>
        /// Gets or sets the distance a slice is offset from the center of a FlexPie.
        /// </summary>
        public double SelectedItemOffset { get; set; }

        /// <summary>
        /// Gets or sets the array that contains names of groups
        /// </summary>
        /// <remarks>
        /// By default the <see cref="FlexPie"/> will obtain the group name from the property of the data source or <see cref="FlexPie.BindingName"/>.
        /// The Titles property will have higher priority.
        /// </remarks>
        public string[] Titles { get; set; }

        /// <summary>
        /// Gets the pie chart data label.
        /// </summary>
        public PieDataLabel DataLabel
        {
            get
            {
                return _DataLabel;
            }
        }

        double[] IPieChart.GetValues()
        {
            // Data is bound lazily, on first use while dirty is set.
            if (dirty)
            {
                Bind();
            }
            return _Values;
        }

        string[] IPieChart.GetNames()
        {
            if (dirty)
            {
                Bind();
            }
            return _Labels;
        }

        string[] IPieChart.GetLegendLabels()
        {
            if (dirty)
            {
                Bind();
            }
            return _Labels;
        }

        IPieDataLabel IPieChart.DataLabel
        {
            get
            {
                return _DataLabel;
            }
        }

        object IPieChart.GetItem(int index)
        {
            object o = null;
            // An IList is read directly by index. Otherwise the source is enumerated up to the
            // index. An index out of range, or a source that is not enumerable, gives null.
            var dt = DataSource as IList;
            if (dt != null && index >= 0 && index < dt.Count)
            {
                o = dt[index];
            }
            else
            {
                var e = DataSource as IEnumerable;
                if (e != null)
                {
                    int i = 0;
                    foreach (var d in e)
                    {
                        if (i == index)
                        {
                            o = d;
                            break;
                        }
                        i++;
                    }
                }
            }

            return o;
        }

        /// <summary>
        /// Occurs when a slice is rendering.
        /// </summary>
        /// <remarks>
        /// If the return value is true, then the slice will be rendered; otherwise won't be rendered.
        /// </remarks>
        /// <param name="engine"></param>
        /// <param name="index">Index of the slice which is rendering.</param>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="w"></param>
        /// <param name="h"></param>
        /// <param name="minWidth"></param>
        /// <param name="minHeight"></param>
        /// <returns></returns>
        bool IPieChart.OnSliceRendering(IRenderEngine engine, double x, double y, int index, double w, double h, double minWidth, double minHeight)
        {
            return true;
        }

        /// <summary>
        /// Occurs when a slice is rendered.
        /// </summary>
        /// <param name="engine"></param>
        /// <param name="index">Index of the slice which is rendered.</param>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="w"></param>
        /// <param name="h"></param>
        /// <param name="minWidth"></param>
        /// <param name="minHeight"></param>
        void IPieChart.OnSliceRendered(IRenderEngine engine, double x, double y, int index, double w, double h, double minWidth, double minHeight)
        {
        }

        /// <summary>
        /// Occurs when a data label is rendering.
        /// </summary>
        /// <remarks>
        /// You may change the content of the label by <paramref name="text"/>.
        /// If the return value is true, the label will be rendered; otherwise won't be rendered.
        /// </remarks>
        /// <param name="engine"></param>
        /// <param name="text"></param>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="index">Index of the slice which this label associates with.</param>
        /// <param name="w"></param>
        /// <param name="h"></param>
        /// <param name="halign">Horizontal alignment of the label. It's between 0.0(left) and 1.0(right).</param>
        /// <param name="valign">Vertical alignment of the label. It's between 0.0(top) and 1.0(bottom).</param>
        /// <returns></returns>
        bool IPieChart.OnLabelRendering(IRenderEngine engine, ref string text, double x, double y, int index, double w, double h, double halign, double valign)
        {
            return true;
        }

        /// <summary>
        /// Occurs when a data label is rendered.
        /// </summary>
        /// <param name="engine"></param>
        /// <param name="text">It's the content displayed by the label.</param>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="index">Index of the slice which this label associates with.</param>
        /// <param name="w"></param>
        /// <param name="h"></param>
        /// <param name="halign">Horizontal alignment of the label. It's between 0.0(left) and 1.0(right).</param>
        /// <param name="valign">Vertical alignment of the label. It's between 0.0(top) and 1.0(bottom).</param>
        void IPieChart.OnLabelRendered(IRenderEngine engine, string text, double x, double y, int index, double w, double h, double halign, double valign)
        {
        }

        double IPieChart.GetSum()
        {
            // This does not bind first, so it returns 0 before any binding has run. A single NaN
            // value makes the sum NaN.
            if (_Values == null)
                return 0;
            return _Values.Sum();
        }

        // IMultiPieChart>
        double[] IMultiPieChart.GetValues(int group)
        {
            // A group index past the last level returns null.
            if (group >= _MultiValues.Count)
                return null;
            return _MultiValues[group];
        }

        /// <summary>
        /// Gets the number of groups in a Multiple Level Pie Chart.
        /// </summary>
        int IMultiPieChart.NGroups
        {
            get { return _NGroups; }
        }

        /// <summary>
        /// Gets the label for the group on a specific level and position.
        /// </summary>
        /// <param name="group">The group position.</param>
        /// <returns>The group label.</returns>
        string IMultiPieChart.GetGroupName(int group)
        {
            // Titles take precedence. When Titles is set but too short, the result is null, with
            // no fallback to the binding names.
            if (Titles != null)
            {
                if (group >= Titles.Length)
                    return null;
                return Titles[group];
            }

            if (group >= _MultiLabels.Count)
                return null;
            return _MultiLabels[group];
        }
        // <IMultiPieChart

        #region protected
        /// <summary>Contains the dirty state of the data source.</summary>
        protected bool dirty = true;

        /// <summary>
        /// Binds the current data source to the current data provider.
        /// </summary>
        /// <remarks>
        /// All concrete subclasses must override this method to specialize data binding.
        /// </remarks>
        protected virtual void Bind()
        {
            // A comma in Binding makes a multi-level pie, one level per non-empty name.
            // "Sales,,Cost" gives 2 levels with Sales first, and _Values is Sales. Names are not
            // trimmed, so "a, b" looks up " b". Labels are read only for the first level.
            _MultiValues.Clear();
            _MultiLabels.Clear();
            if (Binding != null && Binding.IndexOf(',') >= 0)
            {
                _NGroups = 0;
                var bindings = Binding.Split(',');
                for (int i = 0; i < bindings.Length; i++)
                {
                    if (!string.IsNullOrEmpty(bindings[i]))
                    {
                        _NGroups++;
                        _MultiValues.Add(BindValue(bindings[i], _MultiValues.Count == 0 ? BindingName : null));
                        _MultiLabels.Add(bindings[i]);
                    }
                }

                if (_MultiValues.Count > 0 && _MultiValues[0] != null)
                {
                    // When the first level is null, _Values keeps whatever it held before.
                    _Values = _MultiValues[0];
                }
            }
            else
            {
                // A single binding is one level. An empty Binding yields null values.
                _Values = BindValue(Binding, BindingName);
                _MultiValues.Add(_Values);
                _NGroups = 1;
            }
        }
        #endregion

        #region internal data manipulation
        /// <summary>
        /// Returns null when there is no bound list or when name is empty.
        /// </summary>
        double[] BindValue(string name, string labelName)
        {
            double[] values = null;

            // FlexPieSlice list bindings
            var ds = DataReader.GetBoundList(DataSource);
            // A sequence typed as FlexPieSlice takes Name and Value from each slice and ignores
            // name and labelName. This path overwrites _Labels on every call, at every level.
            if (ds is IEnumerable<FlexPieSlice>)
            {
                List<string> lbl = new List<string>();
                List<double> val = new List<double>();
                foreach (FlexPieSlice slc in ds)
                {
                    val.Add(slc.Value);
                    lbl.Add(slc.Name);
                }
                _Labels = lbl.ToArray();
                return val.ToArray();
            }

            // Other enumerables/array bindings
            if (ds != null)
            {

                // Labels or values are collected only when their property name is given, so a null
                // labelName leaves _Labels untouched.
                List<string> ls = string.IsNullOrEmpty(labelName) ? null : new List<string>();
                List<double> vs = string.IsNullOrEmpty(name) ? null : new List<double>();
                foreach (var o in ds)
                {
                    if (o != null)
                    {
                        if (ls != null)
                        {
                            string s = DataUtils.GetValue(o, labelName)?.ToString();
                            ls.Add(s);
                        }
                        if (vs != null)
                        {
                            double d = DataUtils.ToDouble(DataUtils.GetValue(o, name));
                            vs.Add(d);
                        }
                    }
                    else
                    {
                        // A null item still adds a null label and a NaN value, so indexes stay
                        // aligned with the source.
                        if (ls != null)
                            ls.Add(null);
                        if (vs != null)
                            vs.Add(double.NaN);
                    }
                }

                if (ls != null)
                    _Labels = ls.ToArray();
                if (vs != null)
                    values = vs.ToArray();

                return values;
            }

            return values;
        }

        #endregion
    }

}
