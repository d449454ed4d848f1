/*
 * Captures a tree map's binding names, child items path, chart type, data label and, optionally,
 * its bound data into a serializable model, and restores them with Load. It follows the same flow
 * as PieModel. Typed properties are read directly. When serializeData is true and a data source
 * exists, the fields named by BindingName and Binding are copied with the child items path into a
 * DataSourceModel. Load applies the base chart settings, then the tree map properties by
 * reflection, then the data label. It replaces the data source only when the model carries one.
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
    public class TreeMapModel : ChartBaseModel
    {
        public TreeMapModel()
        {
        }
        public TreeMapModel(ITreeMap chart, bool serializeData = false) : base(chart)
        {
            Binding = chart.Binding;
            BindingName = chart.BindingName;
            ChildItemsPath = chart.ChildItemsPath;
            ChartType = chart.ChartType;
            DataLabel = new DataLabelModel(chart.DataLabel, chart);
            // DataSource stays null unless data was requested, the chart has a data source and at
            // least one field name is bound.
            if (serializeData)
            {
                object dataSource = ReflectionExtensions.GetPropertyValue<object>(chart, "DataSource");
                if (dataSource != null)
                {
                    var fieldList = GetDataFields();
                    if (fieldList.Count > 0)
                    {
                        DataSource = new DataSourceModel(dataSource, fieldList, ChildItemsPath);
                    }
                }
            }
        }

        /// <summary>
        /// Same rule as in PieModel: BindingName first, then each non-empty comma-separated Binding
        /// entry, untrimmed and with duplicates kept. Example: BindingName "Region" and Binding
        /// "Size," give [Region, Size].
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
        public DataLabelModel DataLabel { get; set; }
        [DataMember]
        public TreeMapType ChartType { get; set; }
        [DataMember]
        public string Binding { get; set; }
        [DataMember]
        public string BindingName { get; set; }
        [DataMember]
        public string ChildItemsPath { get; set; }
        [DataMember]
        public DataSourceModel DataSource
        {
            get;
            set;
        }
        public static void Load(ITreeMap chart, TreeMapModel model)
        {
            ChartBaseModel.Load(chart, model);
            ReflectionExtensions.SetPropertyValue(chart, "Binding", model.Binding);
            ReflectionExtensions.SetPropertyValue(chart, "BindingName", model.BindingName);
            ReflectionExtensions.SetPropertyValue(chart, "ChildItemsPath", model.ChildItemsPath);
            ReflectionExtensions.SetPropertyValue(chart, "ChartType", model.ChartType);
            // Unlike the pie label, the general DataLabelModel.Load is given the chart's current
            // label object to fill.
            DataLabelModel.Load(chart, chart.DataLabel, model.DataLabel);
            if (model.DataSource != null)
            {
                // The model's own ChildItemsPath rebuilds the records, matching the path used when
                // they were captured.
                ReflectionExtensions.SetPropertyValue(chart, "DataSource", model.DataSource.ToRecords(model.ChildItemsPath));
            }
        }
    }
}
