using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace C1.Chart.Serialization
{
    /// <summary>
    /// Settings shared by all chart kinds. Derived models call the base constructor and Load before
    /// their own.
    /// </summary>
    [System.Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DataContract]
    public class ChartBaseModel
    {
        public ChartBaseModel()
        {
        }

        public ChartBaseModel(IChartBase chart)
        {
            // This records the version of the assembly that defines the chart's type. Load never
            // reads it back.
            Version = chart.GetType().Assembly.GetName().Version.ToString();
            Header = chart.Header;
            Footer = chart.Footer;
            Palette = chart.GetPropertyValue<Palette>("Palette");
            Legend = new LegendModel(chart.Legend, chart);

            // The chart serves as the brush converter for every style. The font converter is used
            // only for styles that carry text.
            IBrushConverter bc = chart;
            IFontConverter ifc = chart as IFontConverter;

            Style = chart.GetStyle(null).GetStyle(bc, ifc);
            HeaderStyle = chart.GetStyle("Header").GetStyle(bc, ifc);
            FooterStyle = chart.GetStyle("Footer").GetStyle(bc, ifc);
            HeaderBorderStyle = chart.GetStyle("HeaderBorder").GetStyle(bc, ifc);
            FooterBorderStyle = chart.GetStyle("FooterBorder").GetStyle(bc, ifc);
            // Plot and Selected styles are converted without fonts.
            PlotStyle = chart.GetStyle("Plot").GetStyle(bc, null);
            SelectedStyle = chart.GetStyle("Selected").GetStyle(bc, null);
        }

        /// <summary>
        /// Returns the X binding, then the Y bindings split on commas with empty pieces dropped.
        /// Pieces are not trimmed: "Date" and "Open,,Close" give [Date, Open, Close], but "Open,
        /// Close" keeps " Close".
        /// </summary>
        internal static List<string> SplitBindings(string bindx, string bind)
        {
            List<string> list = new List<string>();
            if (!string.IsNullOrEmpty(bindx))
            {
                list.Add(bindx);
            }

            if (!string.IsNullOrEmpty(bind))
            {
                var bindings = bind.Split(new char[] { ',' }, System.StringSplitOptions.RemoveEmptyEntries);
                if (bindings.Length > 0)
                {
                    list.AddRange(bindings);
                }
            }

            return list;
        }

        /// <summary>
        /// Gets the version of C1.Chart lib.
        /// </summary>
        [DataMember]
        public string Version { get; set; }

        /// <summary>
        /// Gets or sets text displayed at the bottom of the chart.
        /// </summary>
        [DataMember]
        public string Footer { get; set; }

        /// <summary>
        /// Gets or sets text displayed at the top of the chart.
        /// </summary>
        [DataMember]
        public string Header { get; set; }

        /// <summary>
        /// Gets or sets a collection of brushes to be used by the chart to render data series.
        /// </summary>
        [DataMember]
        public Palette Palette { get; set; }
        /// <summary>
        /// Indicates whether Palette should be serialized.
        /// </summary>
        /// <returns>True, if the property is not the default value, otherwise, false.</returns>
        public bool ShouldSerializePalette()
        {
            // Standard is the default palette.
            return Palette != Palette.Standard;
        }

        /// <summary>
        /// Gets the legend to render as part of the chart.
        /// </summary>
        [DataMember]
        public LegendModel Legend { get; set; }
        /// <summary>
        /// Gets or sets the footer style.
        /// </summary>
        [DataMember]
        public string FooterStyle { get; set; }

        /// <summary>
        /// Gets or sets the footer border style.
        /// </summary>
        [DataMember]
        public string FooterBorderStyle { get; set; }

        /// <summary>
        /// Gets or sets the header style.
        /// </summary>
        [DataMember]
        public string HeaderStyle { get; set; }

        /// <summary>
        /// Gets or sets the header border style.
        /// </summary>
        [DataMember]
        public string HeaderBorderStyle { get; set; }


        /// <summary>
        /// Gets or sets the chart style.
        /// </summary>
        [DataMember]
        public string Style { get; set; }

        /// <summary>
        /// Gets or sets the plot-area style.
        /// </summary>
        [DataMember]
        public string PlotStyle {get;set;}

        /// <summary>
        /// Gets or sets the plot-area selected style
        /// </summary>
        [DataMember]
        public string SelectedStyle { get; set; }

        /// <summary>
        /// The palette is set by name, so a chart without a Palette property ignores it.
        /// model.Legend must not be null.
        /// </summary>
        public static void Load(IChartBase chart, ChartBaseModel model)
        {
            chart.Header = model.Header;
            chart.Footer = model.Footer;

            chart.SetPropertyValue("Palette", model.Palette);
            LegendModel.Load(chart, model.Legend);

            var ifc = chart as IFontConverter;
            // The chart's own style uses the null key. Plot and Selected are restored without a
            // font converter, just as they were saved.
            chart.SetStyle(model.Style.GetStyle(ifc), null);
            chart.SetStyle(model.HeaderStyle.GetStyle(ifc), "Header");
            chart.SetStyle(model.FooterStyle.GetStyle(ifc), "Footer");
            chart.SetStyle(model.HeaderBorderStyle.GetStyle(ifc), "HeaderBorder");
            chart.SetStyle(model.FooterBorderStyle.GetStyle(ifc), "FooterBorder");
            chart.SetStyle(model.PlotStyle.GetStyle(null), "Plot");
            chart.SetStyle(model.SelectedStyle.GetStyle(null), "Selected");
        }
    }
}
