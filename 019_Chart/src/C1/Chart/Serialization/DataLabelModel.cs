using System.ComponentModel;
using System.Runtime.Serialization;

namespace C1.Chart.Serialization
{
    /// <summary>
    /// Shared label settings. Each ShouldSerialize method treats false, empty, 0 or None as the
    /// default and omits it.
    /// </summary>
    [System.Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DataContract]
    public class DataLabelBaseModel
    {
        /// <summary>
        /// Gets or sets a value to whether display labels' border. 
        /// The style of data labels border can be set by Style property of DataLabel
        /// </summary>
        [DataMember]
        public bool Border { get; set; }
        /// <summary>
        /// Indicates whether Border should be serialized.
        /// </summary>
        /// <returns>True, if the property is not the default value, otherwise, false.</returns>
        public bool ShouldSerializeBorder()
        {
            return Border;
        }

        /// <summary>
        /// Gets or sets a format string to determine label's content.
        /// </summary>
        [DataMember]
        public string Content { get; set; }
        /// <summary>
        /// Indicates whether Content should be serialized.
        /// </summary>
        /// <returns>True, if the property is not the default value, otherwise, false.</returns>
        public bool ShouldSerializeContent()
        {
            // Both null and empty content count as the default.
            return !string.IsNullOrEmpty(Content);
        }

        /// <summary>
        /// Gets or sets a value to whether drawing connecting lines between labels and origin points.
        /// Only Pie series observes this properoty currently.
        /// </summary>
        [DataMember]
        public bool ConnectingLine { get; set; }
        /// <summary>
        /// Indicates whether ConnectingLine should be serialized.
        /// </summary>
        /// <returns>True, if the property is not the default value, otherwise, false.</returns>
        public bool ShouldSerializeConnectingLine()
        {
            return ConnectingLine;
        }

        /// <summary>
        /// Gets or sets an offset of axis (in pixel) which is used in BarPlotter to calculate exact position of labels.
        /// </summary>
        [DataMember]
        public int Offset { get; set; }
        /// <summary>
        /// Indicates whether Offset should be serialized.
        /// </summary>
        /// <returns>True, if the property is not the default value, otherwise, false.</returns>
        public bool ShouldSerializeOffset()
        {
            // Offset is in pixels. Zero is the default.
            return Offset != 0;
        }

        /// <summary>
        /// Gets or sets the style name of the datalabel.
        /// </summary>
        [DataMember]
        public string Style { get; set; }
        /// <summary>
        /// Gets or sets the border style name of the datalabel.
        /// </summary>
        [DataMember]
        public string BorderStyle { get; set; }

    }

    [System.Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DataContract]
    public class DataLabelModel: DataLabelBaseModel
    {
        public DataLabelModel()
        {
        }

        /// <summary>
        /// The label style is read with the chart as brush converter and, when the chart has one,
        /// as font converter. The border style is read without a font converter.
        /// </summary>
        public DataLabelModel(IDataLabel dataLabel, IChartBase chart)
        {
            Border = dataLabel.Border;
            ConnectingLine = dataLabel.ConnectingLine;
            Content = dataLabel.Content;
            Offset = dataLabel.Offset;
            Position = dataLabel.Position;
            // "_" is the key of the main label style, and "_Border" is the key of its border
            // style when they are set; the border style is read as "Border".
            Style = dataLabel.GetStyle("_").GetStyle(chart, chart as IFontConverter);
            BorderStyle = dataLabel.GetStyle("Border").GetStyle(chart, null);
        }

        /// <summary>
        /// Gets or sets a value to how labels are postioned relative to origin points. 
        /// </summary>
        [DataMember]
        public LabelPosition Position { get; set; }
        /// <summary>
        /// Indicates whether Position should be serialized.
        /// </summary>
        /// <returns>True, if the property is not the default value, otherwise, false.</returns>
        public bool ShouldSerializePosition()
        {
            return Position != LabelPosition.None;
        }

        /// <summary>
        /// A null model becomes a blank one, so loading resets the label to its defaults rather
        /// than leaving old values.
        /// </summary>
        public static void Load(IChartBase chart, IDataLabel dataLabel, DataLabelModel dataLabelModel)
        {
            if(dataLabelModel == null)
            {
                dataLabelModel = new DataLabelModel();
            }

            // The property order here mirrors the constructor, so a saved label restores field by
            // field.
            dataLabel.Border = dataLabelModel.Border;
            dataLabel.ConnectingLine = dataLabelModel.ConnectingLine;
            dataLabel.Content = dataLabelModel.Content;
            dataLabel.Offset = dataLabelModel.Offset;
            dataLabel.Position = dataLabelModel.Position;
            // The font converter is null when the chart does not implement IFontConverter.
            dataLabel.SetStyle(dataLabelModel.Style.GetStyle(chart as IFontConverter), "_");
            dataLabel.SetStyle(dataLabelModel.BorderStyle.GetStyle(null), "_Border");

        }
    }
}
