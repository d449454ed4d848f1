using System.ComponentModel;
using System.Runtime.Serialization;

namespace C1.Chart.Serialization
{
    [System.Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DataContract]
    public class LegendModel
    {
        /// <summary>
        /// Gets or sets legend position.
        /// </summary>
        [DataMember]
        public Position Position { get; set; } = Position.Right;

        public LegendModel()
        {
        }

        /// <summary>
        /// Captures the legend's settings and its main and title styles as strings.
        /// </summary>
        public LegendModel(ILegend legend, IChartBase chart)
        {
            Position = legend.Position;
            Orientation = legend.Orientation;
            Title = legend.Title;
            Reversed = legend.Reversed;

            // This is null when the chart does not implement IFontConverter.
            var ifc = chart as IFontConverter;
            Style = legend.GetStyle(null).GetStyle(chart, ifc);
            TitleStyle = legend.GetStyle("Title").GetStyle(chart, ifc);
        }

        /// <summary>
        /// Indicates whether Position should be serialized.
        /// </summary>
        /// <returns>True, if the property is not the default value, otherwise, false.</returns>
        public bool ShouldSerializePosition()
        {
            return Position != Position.Right;
        }
        /// <summary>
        /// Gets or sets legend layout orientation.
        /// </summary>
        [DataMember]
        public Orientation Orientation { get; set; }
        /// <summary>
        /// Indicates whether Orientation should be serialized.
        /// </summary>
        /// <returns>True, if the property is not the default value, otherwise, false.</returns>
        public bool ShouldSerializeOrientation()
        {
            // Auto is the default orientation.
            return Orientation != Orientation.Auto;
        }

        ///<summary>
        /// Gets or sets a caption painted above the legend.
        /// </summary>
        [DataMember]
        public string Title { get; set; }

        /// <summary>
        /// Gets or sets legend style.
        /// </summary>
        [DataMember]
        public string Style { get; set; }
        /// <summary>
        /// Gets or sets legend title style.
        /// </summary>
        [DataMember]
        public string TitleStyle { get; set; }
        /// <summary>
        /// Gets or sets a value to indicate whether to reverse legend order than series ordering.
        /// </summary>
        [DataMember]
        public bool Reversed { get; set; }
        /// <summary>
        /// Indicates whether Reversed should be serialized.
        /// </summary>
        /// <returns>True, if the property is not the default value, otherwise, false.</returns>
        public bool ShouldSerializeReversed()
        {
            // False is the default, which keeps series order.
            return Reversed;
        }

        /// <summary>
        /// legendModel must not be null. Position is set directly, while the other values are set
        /// by name and ignored when the legend lacks that property.
        /// </summary>
        public static void Load(IChartBase chart, LegendModel legendModel)
        {
            var legend = chart.Legend;
            legend.Position = legendModel.Position;
            legend.SetPropertyValue("Orientation", legendModel.Orientation);
            legend.SetPropertyValue("Title", legendModel.Title);
            legend.SetPropertyValue("Reversed", legendModel.Reversed);
            var ifc = chart as IFontConverter;
            // The styles are written under the "_" and "_Title" keys.
            legend.SetStyle(legendModel.Style.GetStyle(ifc), "_");
            legend.SetStyle(legendModel.TitleStyle.GetStyle(ifc), "_Title");
        }
    }
}
