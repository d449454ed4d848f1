/*
 * Extends the Cartesian chart model with a radar chart's start angle, direction and radar-specific
 * chart type, and restores them after the base ChartModel settings.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace C1.Chart.Serialization
{
    [DataContract]
    [Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class RadarModel : ChartModel
    {
        public RadarModel()
        {
        }

        public RadarModel(IRadarChart chart, bool serializeData = false) : base(chart, serializeData)
        {
            StartAngle = chart.StartAngle;
            Reversed = chart.Reversed;
            // The chart's ChartType is read by reflection as a RadarChartType and kept under its
            // own name, because the inherited ChartType member is not serialized.
            RadarChartType = ReflectionExtensions.GetPropertyValue<RadarChartType>(chart, "ChartType");
        }
        [DataMember]
        public double StartAngle { get; set; }
        [DataMember]
        public bool Reversed { get; set; }
        [DataMember]
        public RadarChartType RadarChartType { get; set; }

        /// <summary>
        /// Keeps the inherited ChartType out of the XML, so only RadarChartType describes a radar
        /// chart's type.
        /// </summary>
        public override bool ShouldSerializeChartType()
        {
            return false;
        }

        public static void Load(IRadarChart chart, RadarModel model)
        {
            // The base load runs first, and the radar values are then applied on top of it.
            ChartModel.Load(chart, model);
            chart.StartAngle = model.StartAngle;
            ReflectionExtensions.SetPropertyValue(chart, "Reversed", model.Reversed);
            ReflectionExtensions.SetTypedProperty<RadarChartType>(chart, "ChartType", model.RadarChartType);
        }
    }
}
