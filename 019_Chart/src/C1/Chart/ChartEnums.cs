namespace C1.Chart
{
	/// <summary>
	/// Specifies the horizontal alignment of a title.
	/// </summary>
	public enum HorizontalAlignment
	{
		Left,
		Center,
		Right
	}

	/// <summary>
	/// Specifies how overlapping data labels are treated.
	/// </summary>
	public enum LabelOverlapping
	{
		Show,
		Hide
	}

	/// <summary>
	/// Specifies the options of the data label overlapping handling.
	/// </summary>
	[System.Flags]
	public enum LabelOverlappingOptions
	{
		None = 0,
		/// <summary>Labels may lie outside the plot area.</summary>
		OutsidePlotArea = 1,
		/// <summary>Labels may overlap the data points.</summary>
		OverlapDataPoints = 2,
		/// <summary>Labels exclude the data points when they are arranged.</summary>
		ExlucdeDataPoints = 4,
		/// <summary>Of two overlapping labels the first one is hidden.</summary>
		HideFirst = 8,
		/// <summary>Labels that leave the plot area are hidden.</summary>
		StayInsidePlotArea = 16
	}

	/// <summary>
	/// Specifies the position of a data label relative to its point.
	/// </summary>
	public enum LabelPosition
	{
		None,
		Left,
		Top,
		Right,
		Bottom,
		Center,
		Auto
	}

	/// <summary>
	/// Specifies the scroll bars of the legend.
	/// </summary>
	public enum LegendScrollBars
	{
		None,
		Vertical
	}

	/// <summary>
	/// Specifies the coordinates a distance is measured along.
	/// </summary>
	public enum MeasureOption
	{
		X,
		Y,
		XY
	}

	/// <summary>
	/// Specifies the orientation of the legend items.
	/// </summary>
	public enum Orientation
	{
		Auto,
		Vertical,
		Horizontal
	}

	/// <summary>
	/// Specifies how an axis treats labels that overlap.
	/// </summary>
	public enum OverlappingLabels
	{
		/// <summary>Labels that overlap others are hidden.</summary>
		None,
		/// <summary>Labels are trimmed to the available space.</summary>
		Trim,
		/// <summary>Labels are wrapped to the available space.</summary>
		WordWrap
	}

	/// <summary>
	/// Specifies the chart palette.
	/// </summary>
	public enum Palette
	{
		/// <summary>The standard colors.</summary>
		Standard
	}

	/// <summary>
	/// Specifies how overlapping pie labels are treated.
	/// </summary>
	public enum PieLabelOverlapping
	{
		Default,
		Hide,
		Trim
	}

	/// <summary>
	/// Specifies the position of the pie data labels.
	/// </summary>
	public enum PieLabelPosition
	{
		None,
		Inside,
		Center,
		Outside,
		Radial,
		Circular,
		Auto
	}

	/// <summary>
	/// Specifies the position of a chart element.
	/// </summary>
	public enum Position
	{
		None,
		Left,
		Top,
		Right,
		Bottom,
		Auto
	}

	/// <summary>
	/// Specifies how quartiles are calculated.
	/// </summary>
	public enum QuartileCalculation
	{
		/// <summary>The median is included in both halves.</summary>
		InclusiveMedian,
		/// <summary>The median is excluded from both halves.</summary>
		ExclusiveMedian
	}

	/// <summary>
	/// Specifies the type of a radar chart.
	/// </summary>
	public enum RadarChartType
	{
		Column,
		Area,
		Line,
		LineSymbols,
		Scatter
	}

	/// <summary>
	/// Specifies where a series is shown.
	/// </summary>
	public enum SeriesVisibility
	{
		/// <summary>In the plot and in the legend.</summary>
		Visible,
		/// <summary>In the plot only.</summary>
		Plot,
		/// <summary>In the legend only.</summary>
		Legend,
		/// <summary>Nowhere.</summary>
		Hidden
	}

	/// <summary>
	/// Specifies the slice attributes animated on load.
	/// </summary>
	[System.Flags]
	public enum SliceAttribute
	{
		None = 0,
		Radius = 1,
		Sweep = 2,
		Angle = 4
	}

	/// <summary>
	/// Specifies the stacking of the series.
	/// </summary>
	public enum Stacking
	{
		None,
		Stacked,
		Stacked100pc
	}

	/// <summary>
	/// Specifies the shape of the series symbols.
	/// </summary>
	public enum SymbolMarker
	{
		/// <summary>A filled circle.</summary>
		Dot,
		/// <summary>A filled square.</summary>
		Box,
		/// <summary>A filled diamond.</summary>
		Diamond,
		/// <summary>A filled triangle.</summary>
		Tri,
		/// <summary>A filled triangle pointing down.</summary>
		InvertedTri,
		/// <summary>An open circle.</summary>
		Circle,
		/// <summary>An open square.</summary>
		Square,
		/// <summary>An open diamond.</summary>
		OpenDiamond,
		/// <summary>An open triangle.</summary>
		OpenTri,
		/// <summary>An open triangle pointing down.</summary>
		OpenInvertedTri
	}

	/// <summary>
	/// Specifies how text is wrapped.
	/// </summary>
	public enum TextWrapping
	{
		/// <summary>The text is wrapped to the available width.</summary>
		Wrap,
		/// <summary>The text is kept on one line.</summary>
		NoWrap,
		/// <summary>The text is truncated to the available width.</summary>
		Truncate,
		/// <summary>The text is not changed.</summary>
		None = NoWrap
	}

	/// <summary>
	/// Specifies the style of the tick marks.
	/// </summary>
	public enum TickMark
	{
		None,
		Outside,
		Inside,
		Cross
	}

	/// <summary>
	/// Specifies the time unit of the major ticks of a date axis.
	/// </summary>
	public enum TimeUnits
	{
		None,
		Day,
		Week,
		Month,
		Quarter,
		Year
	}

	/// <summary>
	/// Specifies the layout of a tree map.
	/// </summary>
	public enum TreeMapType
	{
		Squarified,
		Horizontal,
		Vertical
	}
}

namespace C1.Chart.Annotation
{
	/// <summary>
	/// Specifies the position of an annotation relative to its anchor.
	/// </summary>
	public enum AnnotationPosition
	{
		Center,
		Top,
		Bottom,
		Left,
		Right
	}
}
