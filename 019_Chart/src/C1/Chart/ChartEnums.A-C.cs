using System;
using System.Linq;

namespace C1.Chart
{
	/// <summary>
	/// Specifies whether an animation occurs on the X axis, Y axis, or both axes of the chart control.
	/// </summary>
	public enum AnimationDirection
	{
		/// <summary>
		/// Animation direction is horizontal.
		/// </summary>
		X,
		/// <summary>
		/// Animation direction is vertical.
		/// </summary>
		Y,
		/// <summary>
		/// Animation direction is vertical and horizontal.
		/// </summary>
		XY,
		/// <summary>
		/// Animation direction follows the chart: points are revealed one after another.
		/// </summary>
		Default
	}

	/// <summary>
	/// This is a flags enum; the values are single bits that can be combined.
	/// </summary>
	[Flags]
	/// <summary>
	/// Specifies whether the chart animates series and axes when they are plotted.
	/// </summary>
	public enum AnimationSettings
	{
		/// <summary>
		/// No animation.
		/// </summary>
		None = 0,
		/// <summary>
		/// Animate Load.
		/// </summary>
		Load = 1,
		/// <summary>
		/// Animate Update.
		/// </summary>
		Update = 2,
		/// <summary>
		/// Animate axes when they are plotted.
		/// </summary>
		AxesLoad = 4,

		/// <summary>
		/// Animates axes when they are updated.
		/// </summary>
		AxesUpdate = 8,

		/// <summary>
		/// Animates updates of axes.
		/// </summary>
		Axes = AnimationSettings.AxesLoad | AnimationSettings.AxesUpdate,

		/// <summary>
		/// Animates updates of axes and load.
		/// </summary>
		All = AnimationSettings.Load | AnimationSettings.Update | AnimationSettings.Axes
	}

	/// <summary>
	/// Define when serie is rendering, Load, Update or Delete.
	/// </summary>
	public enum AnimationState
	{
		/// <summary>
		/// Animate when series is loading.
		/// </summary>
		Load,
		/// <summary>
		/// Animate when series is updating.
		/// </summary>
		Update,
		/// <summary>
		/// Animate when series is deleting.
		/// </summary>
		Delete
	}

	/// <summary>
	/// Determines whether the series, or each item is animated.
	/// </summary>
	public enum AnimationType
	{
		/// <summary>
		/// All series animated at same time.
		/// </summary>
		All,
		/// <summary>
		/// Animate one series after another.
		/// </summary>
		Series,
		/// <summary>
		/// Animate one data point after another.
		/// </summary>
		Points
	}


	/// <summary>
	/// Specifies the ways to display an axis group separator.
	/// </summary>
	public enum AxisGroupSeparator
	{
		/// <summary>
		/// No separators between the groups.
		/// </summary>
		None = 0,
		/// <summary>
		/// Show a vertical separator between the groups.
		/// </summary>
		Vertical = 1,
		/// <summary>
		/// Show a horizontal separator between the groups.
		/// </summary>
		Horizontal = 2,
		/// <summary>
		/// Show horizontal and vertical grid lines between the groups.
		/// </summary>
		Grid = 3
	}

	/// <summary>
	/// Describes the position of an <see cref="ChartElement"/> within a chart control.
	/// </summary>
	public enum ChartElement
	{
		/// <summary>
		/// PlotArea element.
		/// </summary>
		PlotArea,
		/// <summary>
		/// AxisX element.
		/// </summary>
		AxisX,
		/// <summary>
		/// AxisY element.
		/// </summary>
		AxisY,
		/// <summary>
		/// ChartArea element.
		/// </summary>
		ChartArea,
		/// <summary>
		/// Legend element.
		/// </summary>
		Legend,
		/// <summary>
		/// Header element.
		/// </summary>
		Header,
		/// <summary>
		/// Footer element.
		/// </summary>
		Footer,
		/// <summary>
		/// Data series element.
		/// </summary>
		Series,
		/// <summary>
		/// SeriesSymbol element.
		/// </summary>
		SeriesSymbol,
		/// <summary>
		/// DataLabel element.
		/// </summary>
		DataLabel,
		/// <summary>
		/// None.
		/// </summary>
		None
	}

	/// <summary>
	/// Specifies the alignment of label against axis.
	/// </summary>
	public enum AxisLabelAlignment
	{
		/// <summary>
		/// Align label to center.
		/// </summary>
		Center = 0,
		/// <summary>
		/// Align label to left.
		/// </summary>
		Left = 1,
		/// <summary>
		/// Align label to right.
		/// </summary>
		Right = 2,
		/// <summary>
		/// Align label to top.
		/// </summary>
		Top = 3,
		/// <summary>
		/// Align label to bottom.
		/// </summary>
		Bottom = 4
	}

	/// <summary>
	/// Specifies names to reference both chart axes.
	/// </summary>
	public enum AxisType
	{
		/// <summary>
		/// X axis.
		/// </summary>
		X = 0,
		/// <summary>
		/// Y axis.
		/// </summary>
		Y = 1
	}

	/// <summary>
	/// Determines the chart selection mode.
	/// </summary>
	public enum ChartSelectionMode
	{
		/// <summary>
		/// Chart selection is disabled.
		/// </summary>
		None,
		/// <summary>
		/// Indicates that chart selection mode is series.
		/// </summary>
		Series,
		/// <summary>
		/// Indicates that chart selection mode is data point.
		/// </summary>
		Point
	}

	/// <summary>
	/// Specifies the chart type constants to set the chart main chart type.
	/// </summary>
	public enum ChartType
	{
		/// <summary>
		/// Render flat no 3D bar chart cluster on the X-Axis.
		/// </summary>
		Column = 0,
		/// <summary>
		/// Render flat no 3D bar chart cluster on the Y-Axis.
		/// </summary>
		Bar,
		/// <summary>
		/// Render standard line chart.
		/// </summary>
		Line,
		/// <summary>
		/// Render X-Y scatter chart.
		/// </summary>
		Scatter,
		/// <summary>
		/// Render line chart with marker at item X location.
		/// </summary>
		LineSymbols,
		/// <summary>
		/// Render area chart.
		/// </summary>
		Area,
		/// <summary>
		/// Render spline line chart.
		/// </summary>
		Spline,
		/// <summary>
		/// Render spline line chart with marker at item X location.
		/// </summary>
		SplineSymbols,
		/// <summary>
		/// Render spline area chart.
		/// </summary>
		SplineArea,
		/// <summary>
		/// Add bubble to X-Y chart X is Bubble.Center.X the Y value, WidthHeight the Bubble.Width and Bubbe.Height.
		/// </summary>
		Bubble,
		/// <summary>
		/// Draw a price history chart for markets using Japanese candlestick notation.
		/// </summary>
		Candlestick,
		/// <summary>
		/// Draw a price history chart for markets.
		/// </summary>
		HighLowOpenClose,
		/// <summary>
		/// Render funnel chart.
		/// </summary>
		Funnel,
		/// <summary>
		/// Render histogram chart.
		/// </summary>
		Histogram,
		/// <summary>
		/// Render ranged histogram chart.
		/// </summary>
		RangedHistogram,
		/// <summary>
		/// Render step line chart.
		/// </summary>
		Step,
		/// <summary>
		/// Render step line chart with marker at item X location.
		/// </summary>
		StepSymbols,
		/// <summary>
		/// Render step chart.
		/// </summary>
		StepArea
	}

	/// <summary>
	/// Specifies whether the entire item text is shown and the format for shortened text items.
	/// </summary>
	public enum ContentOptions
	{
		/// <summary>
		/// Text will be drawn in a single row and overflow from the shape.
		/// </summary>
		None,
		/// <summary>
		/// Text will be truncated if it is wider than the shape.
		/// </summary>
		Trim,
		/// <summary>
		/// Text is wrapped if it is wider than shape's width.
		/// </summary>
		WordWrap
	}
}
