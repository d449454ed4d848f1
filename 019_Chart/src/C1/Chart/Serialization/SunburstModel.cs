/*
 * Adds the sunburst's child items path to the pie model, and both the base constructor and the
 * base Load already use that path for the data.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace C1.Chart.Serialization
{
    [DataContract]
    [Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class SunburstModel : PieModel
    {
        public SunburstModel()
        {
        }

        public SunburstModel(ISunburst chart, bool serializeData = false) : base(chart, serializeData)
        {
            ChildItemsPath = ReflectionExtensions.GetPropertyValue<string>(chart, "ChildItemsPath");
        }
        [DataMember]
        public string ChildItemsPath { get; set; }

        public static void Load(ISunburst chart, SunburstModel model)
        {
            // PieModel.Load reads ChildItemsPath from this model to rebuild records before the
            // chart's own property is set below.
            PieModel.Load(chart, model);
            ReflectionExtensions.SetPropertyValue(chart, "ChildItemsPath", model.ChildItemsPath);
        }
    }
}
