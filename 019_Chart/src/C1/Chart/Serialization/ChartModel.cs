using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace C1.Chart.Serialization
{
    [System.Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DataContract]
    public class ChartModel : ChartBaseModel
    {
        public ChartModel()
        {
        }

        /// <summary>
        /// Bound data is captured only when serializeData is true. Series get the same flag.
        /// </summary>
        public ChartModel(IChart chart, bool serializeData = false) : base(chart)
        {
            ChartType = chart.ChartType;
            Stacking = chart.Stacking;
            // These values are read by name. A chart type without such a property yields false or
            // null.
            Rotated = chart.GetPropertyValue<bool>("Rotated");
            BindingX = chart.GetPropertyValue<string>("BindingX");
            Binding = chart.GetPropertyValue<string>("Binding");
            if (serializeData)
            {
                var data = chart.GetPropertyValue<object>("DataSource");
                if(data != null)
                {
                    // GetBindings reads BindingX and Binding, so they must be assigned above
                    // before this call.
                    DataSource = new DataSourceModel(data, GetBindings(chart));
                }
            }

            Series = new List<SeriesModel>();
            foreach (var ser in chart.Series)
            {
                Series.Add(new SeriesModel(ser, serializeData));
            }

            Axes = new List<AxisModel>();
            foreach (var axis in chart.GetAxes())
            {
                Axes.Add(new AxisModel(axis));
            }

            Options = new OptionsModel(chart);

            DataLabel = new DataLabelModel(chart.DataLabel, chart);
        }

        /// <summary>
        /// Collects the column names to snapshot: the chart's X binding, its comma-separated Y
        /// bindings, then the bindings of every series with its own DataSource. Duplicates are
        /// kept. Example: "Month" and "Sales,Cost" give [Month, Sales, Cost].
        /// </summary>
        private List<string> GetBindings(IChart chart)
        {
            List<string> list = new List<string>();
            if (!string.IsNullOrEmpty(BindingX))
            {
                list.Add(BindingX);
            }

            if (!string.IsNullOrEmpty(Binding))
            {
                var bindings = Binding.Split(new char[] { ',' }, System.StringSplitOptions.RemoveEmptyEntries);
                if(bindings.Length > 0)
                {
                    list.AddRange(bindings);
                }
            }

            foreach (var item in chart.Series)
            {
                if (item.DataSource != null)
                {
                    var serBind = ChartBaseModel.SplitBindings(item.BindingX, item.Binding);
                    list.AddRange(serBind);
                }
            }

            return list;
        }

        /// <summary>
        /// Gets or sets the type of the chart.
        /// </summary>
        [DataMember]
        public ChartType ChartType { get; set; }
        /// <summary>
        /// Indicates whether ChartType should be serialized.
        /// </summary>
        /// <returns>True, if the property is not the default value, otherwise, false.</returns>
        public virtual bool ShouldSerializeChartType()
        {
            // Column, the default chart type, is left out.
            return ChartType != ChartType.Column;
        }

        /// <summary>
        /// Gets or sets how to stack the series in the chart.
        /// </summary>
        [DataMember]
        public Stacking Stacking { get; set; }
        /// <summary>
        /// Indicates whether Stacking should be serialized.
        /// </summary>
        /// <returns>True, if the property is not the default value, otherwise, false.</returns>
        public bool ShouldSerializeStacking()
        {
            return Stacking != Stacking.None;
        }

        /// <summary>
        /// Gets or sets a value that indicates whether the chart is rotated, that is, 
        /// swapping the horizontal and vertical axes.
        /// </summary>
        [DataMember]
        public bool Rotated { get; set; }

        /// <summary>
        /// Gets list of series data objects to render.
        /// </summary>
        [DataMember]
        public List<SeriesModel> Series { get; set; }

        /// <summary>
        /// Gets the collection of axes in this chart.
        /// </summary>
        [DataMember]
        public List<AxisModel> Axes { get; set; }

        /// <summary>
        /// Gets the DataLabel object to determine appearance and content of the data labels.
        /// </summary>
        [DataMember]
        public DataLabelModel DataLabel { get; set; }

        /// <summary>
        /// Gets or sets a property on a data source object to provide X values.
        /// </summary>
        [DataMember]
        public string BindingX { get; set; }

        /// <summary>
        /// Gets or sets a property on a data source object to provide Y values.
        /// </summary>
        [DataMember]
        public string Binding { get; set; }

        /// <summary>
        /// Data Option
        /// </summary>
        [DataMember]
        public OptionsModel Options { get; set; }

        /// <summary>
        /// Data Source
        /// </summary>
        [DataMember]
        public DataSourceModel DataSource { get; set; }

        /// <summary>
        /// Base settings such as header, legend and styles are restored first, then type, settings,
        /// axes, series, labels and finally data.
        /// </summary>
        public static void Load(IChart chart, ChartModel model)
        {
            ChartBaseModel.Load(chart, model);
            chart.ChartType = model.ChartType;
            chart.Stacking = model.Stacking;
            chart.SetPropertyValue("Rotated", model.Rotated);
            chart.SetPropertyValue("Binding", model.Binding);
            chart.SetPropertyValue("BindingX", model.BindingX);

            // Axes are matched by position: the first model axis goes to AxisX and the second to
            // AxisY. The model must hold no more than two.
            var axes = new List<IAxis>() { chart.AxisX, chart.AxisY };
            for (int i = 0; i < model.Axes.Count; i++)
            {
                AxisModel.Load(axes[i], model.Axes[i]);
            }

            // New series replace the chart's existing series as a whole. They are not merged with
            // them.
            var series = new List<ISeries>();
            foreach (var ser in model.Series)
            {
                var s = chart.CreateSeries();
                series.Add(s);
                SeriesModel.Load(s, ser);
            }
            chart.Series = series;

            OptionsModel.Load(chart, model.Options);

            DataLabelModel.Load(chart, chart.DataLabel, model.DataLabel);

            if(model.DataSource != null)
            {
                chart.SetPropertyValue("DataSource", model.DataSource.ToRecords());
            }
        }        
    }
}
