/*
 * Copies a pie chart's data label settings into a serializable model and writes them back. The
 * constructor reads the label's border, connecting line, offset, content, position and two styles.
 * The static Load writes the same values onto the chart's current label. XmlSerializer needs the
 * empty constructor, and Load also uses it when no model is given.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace C1.Chart.Serialization
{
    [DataContract]
    [Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class PieDataLabelModel : DataLabelBaseModel
    {
        public PieDataLabelModel()
        {
        }
        public PieDataLabelModel(IPieDataLabel dataLabel, IPieChart pieChart)
        {
            Border = dataLabel.Border;
            ConnectingLine = dataLabel.ConnectingLine;
            Offset = dataLabel.Offset;
            Content = dataLabel.Content;
            Position = dataLabel.Position;
            // The label text style is kept under "_" and the border style under "_Border" (read as
            // "Border"). Load writes them back to the same keys. Only the text style uses the
            // chart's font converter.
            Style = dataLabel.GetStyle("_").GetStyle(pieChart, pieChart as IFontConverter);
            BorderStyle = dataLabel.GetStyle("Border").GetStyle(pieChart, null);
        }

        [DataMember]
        public PieLabelPosition Position { get; set; }

        /// <summary>
        /// Follows the ShouldSerialize&lt;Name&gt; pattern that XmlSerializer honours. Position is
        /// written only when it is not Center, so Center acts as the default value.
        /// </summary>
        public bool ShouldSerializePosition()
        {
            return Position != PieLabelPosition.Center;
        }


        public static void Load(IPieChart chart, PieDataLabelModel pieDataLabelModel)
        {        
            IPieDataLabel dataLabel = chart.DataLabel;
            // With no saved label, a blank model is loaded instead. The label is then reset to
            // that model's values rather than left unchanged.
            if (pieDataLabelModel == null)
            {
                pieDataLabelModel = new PieDataLabelModel();
            }
            dataLabel.Border = pieDataLabelModel.Border;
            dataLabel.ConnectingLine = pieDataLabelModel.ConnectingLine;
            dataLabel.Content = pieDataLabelModel.Content;
            dataLabel.Offset = pieDataLabelModel.Offset;
            dataLabel.Position = pieDataLabelModel.Position;
            // The text style is rebuilt through the chart's font converter. The border style is
            // rebuilt with none, matching how the constructor captured each one.
            dataLabel.SetStyle(pieDataLabelModel.Style.GetStyle(chart as IFontConverter), "_");
            dataLabel.SetStyle(pieDataLabelModel.BorderStyle.GetStyle(null), "_Border");
        }
    }
}
