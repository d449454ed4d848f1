/*
 * Captures a pie chart's geometry, binding names, data label and, optionally, its bound data into
 * a serializable model, and restores them with Load. The constructor reads typed chart properties
 * directly and the binding strings by reflection. When serializeData is true and the chart has a
 * data source, the fields named by BindingName and Binding are copied into a DataSourceModel. Load
 * applies the base chart settings, then the pie properties by reflection, then the data label. It
 * replaces the data source only when the model carries one. SunburstModel derives from this class
 * and adds a child items path used for the data.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace C1.Chart.Serialization
{
    [DataContract]
    [Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class PieModel : ChartBaseModel
    {
        public PieModel()
        {
        }

        public PieModel(IPieChart chart, bool serializeData = false) : base(chart)
        {
            InnerRadius = chart.InnerRadius;
            Offset = chart.Offset;
            StartAngle = chart.StartAngle;
            Reversed = chart.Reversed;
            Binding = ReflectionExtensions.GetPropertyValue<string>(chart, "Binding");
            BindingName = ReflectionExtensions.GetPropertyValue<string>(chart, "BindingName");

            DataLabel = new PieDataLabelModel(chart.DataLabel, chart);
            // Data is copied only on request. With no data source or no bound field name,
            // DataSource stays null, and Load later keeps the chart's existing data.
            if (serializeData)
            {
                object dataSource = ReflectionExtensions.GetPropertyValue<object>(chart, "DataSource");
                if (dataSource != null)
                {
                    var fieldList = GetDataFields();
                    if (fieldList.Count > 0)
                    {
                        // For a sunburst chart, its child items path is handed to DataSourceModel
                        // along with the fields. For any other pie chart it is null.
                        ISunburst sunburst = chart as ISunburst;
                        string childItemsPath = sunburst != null ? ReflectionExtensions.GetPropertyValue<string>(sunburst, "ChildItemsPath") : null;
                        DataSource = new DataSourceModel(dataSource, fieldList, childItemsPath);
                    }
                }
            }
        }

        /// <summary>
        /// Builds the field list: BindingName first, then each non-empty comma-separated entry of
        /// Binding. Entries are not trimmed and duplicates are kept. Example: BindingName "Country"
        /// and Binding "Sales,,Cost" give [Country, Sales, Cost].
        /// </summary>
        private List<string> GetDataFields()
        {
            List<string> fieldList = new List<string>();
            if (!string.IsNullOrEmpty(BindingName))
            {
                fieldList.Add(BindingName);
            }
            if (!string.IsNullOrEmpty(Binding))
            {
                var values = Binding.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                if (values.Length > 0)
                {
                    fieldList.AddRange(values);
                }
            }
            return fieldList;
        }

        [DataMember]
        public double InnerRadius { get; set; }
        [DataMember]
        public double Offset { get; set; }
        [DataMember]
        public double StartAngle { get; set; }
        [DataMember]
        public PieDataLabelModel DataLabel { get; set; }
        [DataMember]
        public bool Reversed { get; set; }
        [DataMember]
        public string Binding { get; set; }
        [DataMember]
        public string BindingName { get; set; }
        [DataMember]
        public DataSourceModel DataSource
        {
            get;
            set;
        }

        public static void Load(IPieChart chart, PieModel model)
        {
            ChartBaseModel.Load(chart, model);
            ReflectionExtensions.SetPropertyValue(chart, "InnerRadius", model.InnerRadius);
            ReflectionExtensions.SetPropertyValue(chart, "Offset", model.Offset);
            ReflectionExtensions.SetPropertyValue(chart, "StartAngle", model.StartAngle);
            ReflectionExtensions.SetPropertyValue(chart, "Reversed", model.Reversed);
            // Binding and BindingName are set before the data source below, so the chart already
            // has its field names when the records arrive.
            ReflectionExtensions.SetPropertyValue(chart, "Binding", model.Binding);
            ReflectionExtensions.SetPropertyValue(chart, "BindingName", model.BindingName);

            PieDataLabelModel.Load(chart, model.DataLabel);

            // Only a model that carried data replaces the chart's data source. If the model is a
            // SunburstModel, its child items path is used to rebuild the records; otherwise null
            // is passed.
            if (model.DataSource != null)
            {
                string childItemsPath = (model as SunburstModel)?.ChildItemsPath;
                ReflectionExtensions.SetPropertyValue(chart, "DataSource", model.DataSource.ToRecords(childItemsPath));
            }
        }
    }
}
