/*
 * Turns a series, an axis or a chart's options into data-contract models and applies them back,
 * with each style stored as one line of text through StyleText. Each model has a constructor that
 * reads the live object and a static Load that writes the model back. Load mostly sets properties
 * by name through SetPropertyValue, so the name strings must match the target's property names.
 * Colors are written through the chart acting as a brush converter and read back as hexadecimal
 * ARGB ints, and fonts go through the chart acting as a font converter.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Runtime.Serialization;
using System.Text;

namespace C1.Chart.Serialization
{
	/// <summary>
	/// The serializable settings of a series.
	/// </summary>
	[Serializable]
	[EditorBrowsable(EditorBrowsableState.Never)]
	[DataContract]
	public class SeriesModel
	{
		/// <summary>
		/// Initializes an empty model.
		/// </summary>
		public SeriesModel()
		{
		}

		/// <summary>
		/// Initializes a model of the series; with serializeData the series' own data go with it.
		/// </summary>
		public SeriesModel(ISeries series, bool serializeData = false)
		{
			Name = series.Name;
			ChartType = series.ChartType;
			Binding = series.Binding;
			BindingX = series.BindingX;
			Visibility = series.Visibility;
			SymbolMarker = series.SymbolMarker;
			SymbolSize = series.SymbolSize;
			StackingGroup = series.StackingGroup;
			LegendGroup = series.LegendGroup;
			// The style is only captured when the series supplies styles and belongs to a chart,
			// because the chart does the color and font conversion; otherwise Style stays null and
			// Load leaves the series' style untouched.
			var chart = series.Chart;
			var provider = series as IStyleProvider;
			if (provider != null && chart != null)
				Style = provider.GetStyle(null).GetStyle(chart, chart as IFontConverter);
			// Data are copied only on request, and the X and Y binding names are handed to the
			// data model so it knows which fields of the records to keep.
			if (serializeData && series.DataSource != null)
				DataSource = new DataSourceModel(series.DataSource, ChartBaseModel.SplitBindings(BindingX, Binding));
		}

		[DataMember]
		public string Name { get; set; }

		[DataMember]
		public ChartType? ChartType { get; set; }

		[DataMember]
		public string Binding { get; set; }

		[DataMember]
		public string BindingX { get; set; }

		[DataMember]
		public SeriesVisibility Visibility { get; set; }

		[DataMember]
		public SymbolMarker SymbolMarker { get; set; }

		[DataMember]
		public int SymbolSize { get; set; }

		[DataMember]
		public int StackingGroup { get; set; }

		[DataMember]
		public string LegendGroup { get; set; }

		[DataMember]
		public string Style { get; set; }

		[DataMember]
		public DataSourceModel DataSource { get; set; }

		/// <summary>
		/// Applies the model to the series.
		/// </summary>
		public static void Load(ISeries series, SeriesModel model)
		{
			if (model == null)
				return;
			// ChartType is assigned directly, and before the other properties; the rest are set by
			// name, so a renamed series property would not show up here at compile time.
			series.ChartType = model.ChartType;
			series.SetPropertyValue("Name", model.Name);
			series.SetPropertyValue("Binding", model.Binding);
			series.SetPropertyValue("BindingX", model.BindingX);
			series.SetPropertyValue("Visibility", model.Visibility);
			series.SetPropertyValue("SymbolMarker", model.SymbolMarker);
			series.SetPropertyValue("SymbolSize", model.SymbolSize);
			series.SetPropertyValue("StackingGroup", model.StackingGroup);
			series.SetPropertyValue("LegendGroup", model.LegendGroup);
			var provider = series as IStyleProvider;
			// A null Style means nothing was captured, so the series keeps its current style
			// instead of losing it.
			if (provider != null && model.Style != null)
				provider.SetStyle(model.Style.GetStyle(series.Chart as IFontConverter), null);
			// The data source is only replaced when the model carries data, so a model saved
			// without data keeps whatever the series is already bound to.
			if (model.DataSource != null)
				series.SetPropertyValue("DataSource", model.DataSource.ToRecords());
		}
	}

	/// <summary>
	/// The serializable settings of an axis.
	/// </summary>
	[Serializable]
	[EditorBrowsable(EditorBrowsableState.Never)]
	[DataContract]
	public class AxisModel
	{
		/// <summary>
		/// Initializes an empty model.
		/// </summary>
		public AxisModel()
		{
		}

		/// <summary>
		/// Initializes a model of the axis.
		/// </summary>
		public AxisModel(IAxis axis)
		{
			Position = axis.Position;
			Reversed = axis.Reversed;
			Origin = axis.Origin;
			Labels = axis.Labels;
			MajorGrid = axis.MajorGrid;
			MajorTickMarks = axis.MajorTickMarks;
			MajorUnit = axis.MajorUnit;
			MinorGrid = axis.MinorGrid;
			MinorTickMarks = axis.MinorTickMarks;
			MinorUnit = axis.MinorUnit;
			AxisLine = axis.AxisLine;
			LabelAlignment = axis.LabelAlignment;
			LogBase = axis.LogBase;
			Min = axis.Min;
			Max = axis.Max;
			LabelAngle = axis.LabelAngle;
			Format = axis.Format;
			Title = axis.Title;
			OverlappingLabels = axis.OverlappingLabels;
			var chart = axis.Chart;
			// Without a chart there is no converter, so all four style strings stay null and Load
			// skips them.
			if (chart != null)
			{
				var ifc = chart as IFontConverter;
				Style = axis.GetStyle(null).GetStyle(chart, ifc);
				TitleStyle = axis.GetStyle("Title").GetStyle(chart, ifc);
				// The grid styles are written without a font converter, so their text never has a
				// font entry; Load reads them back with null to match.
				MajorGridStyle = axis.GetStyle("MajorGrid").GetStyle(chart, null);
				MinorGridStyle = axis.GetStyle("MinorGrid").GetStyle(chart, null);
			}
		}

		[DataMember] public Position Position { get; set; }
		[DataMember] public bool Reversed { get; set; }
		[DataMember] public double Origin { get; set; }
		[DataMember] public bool Labels { get; set; }
		[DataMember] public bool MajorGrid { get; set; }
		[DataMember] public TickMark MajorTickMarks { get; set; }
		[DataMember] public double MajorUnit { get; set; }
		[DataMember] public bool MinorGrid { get; set; }
		[DataMember] public TickMark MinorTickMarks { get; set; }
		[DataMember] public double MinorUnit { get; set; }
		[DataMember] public bool AxisLine { get; set; }
		[DataMember] public AxisLabelAlignment LabelAlignment { get; set; }
		[DataMember] public double LogBase { get; set; }
		[DataMember] public double Min { get; set; }
		[DataMember] public double Max { get; set; }
		[DataMember] public double LabelAngle { get; set; }
		[DataMember] public string Format { get; set; }
		[DataMember] public string Title { get; set; }
		[DataMember] public OverlappingLabels OverlappingLabels { get; set; }
		[DataMember] public string Style { get; set; }
		[DataMember] public string TitleStyle { get; set; }
		[DataMember] public string MajorGridStyle { get; set; }
		[DataMember] public string MinorGridStyle { get; set; }

		/// <summary>
		/// Applies the model to the axis.
		/// </summary>
		public static void Load(IAxis axis, AxisModel model)
		{
			if (model == null)
				return;
			axis.SetPropertyValue("Position", model.Position);
			axis.SetPropertyValue("Reversed", model.Reversed);
			axis.SetPropertyValue("Origin", model.Origin);
			axis.SetPropertyValue("Labels", model.Labels);
			axis.SetPropertyValue("MajorGrid", model.MajorGrid);
			axis.SetPropertyValue("MajorTickMarks", model.MajorTickMarks);
			axis.SetPropertyValue("MajorUnit", model.MajorUnit);
			axis.SetPropertyValue("MinorGrid", model.MinorGrid);
			axis.SetPropertyValue("MinorTickMarks", model.MinorTickMarks);
			axis.SetPropertyValue("MinorUnit", model.MinorUnit);
			axis.SetPropertyValue("AxisLine", model.AxisLine);
			axis.SetPropertyValue("LabelAlignment", model.LabelAlignment);
			axis.SetPropertyValue("LogBase", model.LogBase);
			axis.SetPropertyValue("Min", model.Min);
			axis.SetPropertyValue("Max", model.Max);
			axis.SetPropertyValue("LabelAngle", model.LabelAngle);
			axis.SetPropertyValue("Format", model.Format);
			axis.SetPropertyValue("Title", model.Title);
			axis.SetPropertyValue("OverlappingLabels", model.OverlappingLabels);
			var ifc = axis.Chart as IFontConverter;
			// Each style is only applied when it was captured, under the same keys the constructor
			// read plus a leading underscore.
			if (model.Style != null)
				axis.SetStyle(model.Style.GetStyle(ifc), "_");
			if (model.TitleStyle != null)
				axis.SetStyle(model.TitleStyle.GetStyle(ifc), "_Title");
			if (model.MajorGridStyle != null)
				axis.SetStyle(model.MajorGridStyle.GetStyle(null), "_MajorGrid");
			if (model.MinorGridStyle != null)
				axis.SetStyle(model.MinorGridStyle.GetStyle(null), "_MinorGrid");
		}
	}

	/// <summary>
	/// The serializable options of a Cartesian chart.
	/// </summary>
	[Serializable]
	[EditorBrowsable(EditorBrowsableState.Never)]
	[DataContract]
	public class OptionsModel
	{
		/// <summary>
		/// These strings name properties both on this model and on the chart's options object: Load
		/// reads each one from the model and writes it to the options by name. ClusterSize is left
		/// out because the model keeps it as two members.
		/// </summary>
		private static readonly string[] Names =
		{
			"InterpolateNulls", "BubbleMinSize", "BubbleMaxSize", "FunnelNeckWidth", "FunnelNeckHeight", "FunnelType",
			"HistogramCumulativeMode", "HistogramBinWidth", "HistogramNormalCurve", "HistogramAppearance"
		};

		/// <summary>
		/// Initializes an empty model.
		/// </summary>
		public OptionsModel()
		{
		}

		/// <summary>
		/// Initializes a model of the options of the chart.
		/// </summary>
		public OptionsModel(IChart chart)
		{
			// A missing option, or one of another type, fails the "as" cast and falls back to the
			// same default as the member's initializer; for example a missing BubbleMaxSize gives
			// 30.
			InterpolateNulls = chart.GetOption("InterpolateNulls") as bool? ?? false;
			BubbleMinSize = chart.GetOption("BubbleMinSize") as double? ?? 5;
			BubbleMaxSize = chart.GetOption("BubbleMaxSize") as double? ?? 30;
			FunnelNeckWidth = chart.GetOption("FunnelNeckWidth") as double? ?? 0.2;
			FunnelNeckHeight = chart.GetOption("FunnelNeckHeight") as double? ?? 0.2;
			FunnelType = chart.GetOption("FunnelType") as FunnelChartType? ?? FunnelChartType.Default;
			HistogramCumulativeMode = chart.GetOption("HistogramCumulativeMode") as bool? ?? false;
			HistogramBinWidth = chart.GetOption("HistogramBinWidth") as double? ?? double.NaN;
			HistogramNormalCurve = chart.GetOption("HistogramNormalCurve") as bool? ?? false;
			HistogramAppearance = chart.GetOption("HistogramAppearance") as HistogramAppearance? ?? HistogramAppearance.Histogram;
			// When the option is not an ElementSize, the initializers keep 70 and Percentage.
			var cluster = chart.GetOption("ClusterSize") as ElementSize;
			if (cluster != null)
			{
				ClusterSizeValue = cluster.Value;
				ClusterSizeType = cluster.SizeType;
			}
		}

		[DataMember] public bool InterpolateNulls { get; set; }
		[DataMember] public double ClusterSizeValue { get; set; } = 70;
		[DataMember] public ElementSizeType ClusterSizeType { get; set; } = ElementSizeType.Percentage;
		[DataMember] public double BubbleMinSize { get; set; } = 5;
		[DataMember] public double BubbleMaxSize { get; set; } = 30;
		[DataMember] public double FunnelNeckWidth { get; set; } = 0.2;
		[DataMember] public double FunnelNeckHeight { get; set; } = 0.2;
		[DataMember] public FunnelChartType FunnelType { get; set; }
		[DataMember] public bool HistogramCumulativeMode { get; set; }
		[DataMember] public double HistogramBinWidth { get; set; } = double.NaN;
		[DataMember] public bool HistogramNormalCurve { get; set; }
		[DataMember] public HistogramAppearance HistogramAppearance { get; set; } = HistogramAppearance.Histogram;

		/// <summary>
		/// Applies the model to the options object of the chart.
		/// </summary>
		public static void Load(IChart chart, OptionsModel model)
		{
			if (model == null)
				return;
			// The options are reached by name on the chart; a chart without an Options object
			// leaves Load with nothing to do.
			var options = chart.GetPropertyValue<object>("Options");
			if (options == null)
				return;
			// Every listed option is written, defaults included, so loading overwrites any option
			// the chart already had.
			foreach (var name in Names)
				options.SetPropertyValue(name, model.GetPropertyValue<object>(name));
			// ClusterSize is rebuilt from its two stored parts as a new ElementSize.
			options.SetPropertyValue("ClusterSize", new ElementSize { Value = model.ClusterSizeValue, SizeType = model.ClusterSizeType });
		}
	}

	/// <summary>
	/// Writes styles as text ("fill:FF0000FF;stroke:...;thickness:1;font:Arial,12,0") and reads
	/// them back. Colors are written by the chart's brush converter and read as hexadecimal ARGB.
	/// </summary>
	internal static class StyleText
	{
		/// <summary>
		/// Writes the style as text; null for no style.
		/// </summary>
		internal static string GetStyle(this _Style style, IBrushConverter brushConverter, IFontConverter fontConverter)
		{
			if (style == null)
				return null;
			// Entries are "key:value;" pairs. For example, an int fill of 255 with no brush
			// converter, thickness 1.5, alignment 0 and no font gives
			// "fill:000000FF;thickness:1.5;halign:0;".
			var sb = new StringBuilder();
			AppendColor(sb, "fill", style.Fill, brushConverter);
			AppendColor(sb, "stroke", style.Stroke, brushConverter);
			// "R" with the invariant culture writes a double that parses back to the same value in
			// any locale.
			sb.Append("thickness:").Append(style.StrokeThickness.ToString("R", CultureInfo.InvariantCulture)).Append(';');
			sb.Append("halign:").Append(style.HAlign.ToString(CultureInfo.InvariantCulture)).Append(';');
			if (style.Font != null && fontConverter != null)
			{
				var f = fontConverter.Convert(style.Font);
				if (!string.IsNullOrEmpty(f.fontName))
				{
					// Commas and semicolons in the font name become spaces, because a comma
					// separates the font parts and a semicolon ends the entry.
					sb.Append("font:").Append(f.fontName.Replace(",", " ").Replace(";", " ")).Append(',')
						.Append(f.fontSize.ToString("R", CultureInfo.InvariantCulture)).Append(',')
						.Append(f.fontStyle.ToString(CultureInfo.InvariantCulture)).Append(';');
				}
			}
			return sb.ToString();
		}

		/// <summary>
		/// Reads a style written by <see cref="GetStyle(_Style, IBrushConverter, IFontConverter)"/>;
		/// null for no text.
		/// </summary>
		internal static _Style GetStyle(this string text, IFontConverter fontConverter)
		{
			if (string.IsNullOrEmpty(text))
				return null;
			var style = new _Style();
			// Empty pieces, such as the one after the final ';', are dropped by the split.
			foreach (var part in text.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
			{
				int i = part.IndexOf(':');
				// A piece with no colon, or with nothing before it, is skipped, and an unknown key
				// falls through the switch, so odd text only leaves members at their defaults.
				if (i <= 0)
					continue;
				var key = part.Substring(0, i).Trim();
				var value = part.Substring(i + 1).Trim();
				switch (key)
				{
					case "fill":
						style.Fill = ParseColor(value);
						break;
					case "stroke":
						style.Stroke = ParseColor(value);
						break;
					case "thickness":
						double t;
						// A value that does not parse leaves the thickness as the new style has
						// it.
						if (double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out t))
							style.StrokeThickness = t;
						break;
					case "halign":
						int h;
						if (int.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out h))
							style.HAlign = h;
						break;
					case "font":
						// Without a font converter the font entry is ignored, which matches how
						// grid styles are written and read.
						if (fontConverter != null)
						{
							var f = value.Split(',');
							// Missing or unreadable size and style parts stay 0 before going to
							// ConvertBack; for "Arial" alone the call gets ("Arial", 0, 0).
							double size = 0;
							int fs = 0;
							if (f.Length > 1)
								double.TryParse(f[1], NumberStyles.Float, CultureInfo.InvariantCulture, out size);
							if (f.Length > 2)
								int.TryParse(f[2], NumberStyles.Integer, CultureInfo.InvariantCulture, out fs);
							style.Font = fontConverter.ConvertBack(f[0], size, fs);
						}
						break;
				}
			}
			return style;
		}

		private static void AppendColor(StringBuilder sb, string key, object color, IBrushConverter brushConverter)
		{
			if (color == null)
				return;
			// The brush converter has the first say; an int color it cannot convert is written as
			// eight hex digits, and any other color it cannot convert is left out of the text.
			string s = brushConverter != null ? brushConverter.Convert(color) : null;
			if (s == null && color is int)
				s = ((int)color).ToString("X8", CultureInfo.InvariantCulture);
			if (s != null)
				sb.Append(key).Append(':').Append(s).Append(';');
		}

		private static object ParseColor(string value)
		{
			int argb;
			// HexNumber parsing into an int accepts all eight digits, so "FFFFFFFF" becomes -1 and
			// matches what X8 wrote. Text that is not plain hex, such as a different brush format,
			// gives null.
			if (int.TryParse(value, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out argb))
				return argb;
			return null;
		}
	}
}
