using System;
using C1.Chart;

/// <summary>
/// Reads chart options and the space an axis needs beyond the ends of the plot area.
/// </summary>
internal static class ChartOptionReader
{
	/// <summary>
	/// Gets a chart option, or the default when the chart has no such option of type T.
	/// </summary>
	public static T GetOption<T>(IChart chart, string name, T defaultValue = default(T))
	{
		if (chart == null)
			return defaultValue;
		var value = chart.GetOption(name);
		if (value is T)
			return (T)value;
		return defaultValue;
	}

	/// <summary>
	/// The room a horizontal axis needs left of the plot: half its widest label.
	/// </summary>
	public static double LeftOverhang(IAxis axis)
	{
		return ShowsLabels(axis) ? 0.5 * axis.AnnoSize.Width : 0;
	}

	/// <summary>
	/// The room a horizontal axis needs right of the plot: half its widest label.
	/// </summary>
	public static double RightOverhang(IAxis axis)
	{
		return ShowsLabels(axis) ? 0.5 * axis.AnnoSize.Width : 0;
	}

	/// <summary>
	/// The room a vertical axis needs above the plot: half its tallest label.
	/// </summary>
	public static double TopOverhang(IAxis axis)
	{
		return ShowsLabels(axis) ? 0.5 * axis.AnnoSize.Height : 0;
	}

	/// <summary>
	/// The room a vertical axis needs below the plot: half its tallest label.
	/// </summary>
	public static double BottomOverhang(IAxis axis)
	{
		return ShowsLabels(axis) ? 0.5 * axis.AnnoSize.Height : 0;
	}

	/// <summary>
	/// Gets whether the axis shows a label at its minimum, where it meets the other axis.
	/// </summary>
	public static bool ShowsLabelAtMin(IAxis axis)
	{
		if (!ShowsLabels(axis))
			return false;
		var values = axis.GetValues();
		if (values == null || values.Count == 0)
			return false;
		double min = axis.GetMin();
		double max = axis.GetMax();
		double tol = 1e-9 * Math.Max(1, Math.Abs(max - min));
		foreach (var v in values)
		{
			if (Math.Abs(v - min) <= tol)
				return true;
		}
		return false;
	}

	/// <summary>
	/// Gets the rectangle covered by the two axes: the horizontal extent of the horizontal axis
	/// and the vertical extent of the vertical one; the plot rectangle when they have no layout.
	/// </summary>
	public static _Rect GetContentRect(IChart chart, IAxis axisX, IAxis axisY)
	{
		var plot = chart.GetPlotRect();
		if (axisX == null || axisY == null)
			return plot;
		IAxis hor = axisX.AxisType == AxisType.X ? axisX : axisY;
		IAxis ver = axisX.AxisType == AxisType.X ? axisY : axisX;
		var rh = hor.Rect;
		var rv = ver.Rect;
		if (rh == _Rect.Empty || rv == _Rect.Empty || rh.Width <= 0 || rv.Height <= 0)
			return plot;
		return new _Rect(rh.Left, rv.Top, rh.Width, rv.Height);
	}

	private static bool ShowsLabels(IAxis axis)
	{
		return axis != null && axis.Labels && axis.Position != Position.None;
	}
}

/// <summary>
/// Date steps and formats of date axes.
/// </summary>
internal static class DateAxisSteps
{
	private static readonly TimeSpan[] Steps =
	{
		TimeSpan.FromSeconds(1), TimeSpan.FromSeconds(2), TimeSpan.FromSeconds(5), TimeSpan.FromSeconds(10),
		TimeSpan.FromSeconds(15), TimeSpan.FromSeconds(30), TimeSpan.FromMinutes(1), TimeSpan.FromMinutes(2),
		TimeSpan.FromMinutes(5), TimeSpan.FromMinutes(10), TimeSpan.FromMinutes(15), TimeSpan.FromMinutes(30),
		TimeSpan.FromHours(1), TimeSpan.FromHours(2), TimeSpan.FromHours(3), TimeSpan.FromHours(6),
		TimeSpan.FromHours(12), TimeSpan.FromDays(1), TimeSpan.FromDays(2), TimeSpan.FromDays(7),
		TimeSpan.FromDays(14), TimeSpan.FromDays(30), TimeSpan.FromDays(60), TimeSpan.FromDays(90),
		TimeSpan.FromDays(180), TimeSpan.FromDays(365)
	};

	/// <summary>
	/// Gets the default label format for a date range given as OLE Automation values.
	/// </summary>
	public static string GetDefaultFormat(double max, double min)
	{
		double days = Math.Abs(max - min);
		if (double.IsNaN(days))
			return "d";
		if (days > 2 * 365)
			return "yyyy";
		if (days > 60)
			return "MMM yyyy";
		if (days > 2)
			return "d MMM";
		if (days > 1.0 / 24)
			return "d MMM HH:mm";
		if (days > 1.0 / 1440)
			return "HH:mm";
		return "HH:mm:ss";
	}

	/// <summary>
	/// Gets the smallest round step (seconds, minutes, hours, days, weeks, months or whole years)
	/// not below the span. A format that shows no time of day gives steps of a day at least.
	/// </summary>
	public static TimeSpan GetRoundStep(TimeSpan span, string format)
	{
		bool dateOnly = !string.IsNullOrEmpty(format) && format.IndexOfAny(new[] { 'h', 'H', 'm', 's', 't', 'f' }) < 0
			&& format != "g" && format != "G" && format != "T" && format != "t";
		foreach (var step in Steps)
		{
			if (dateOnly && step.TotalDays < 1)
				continue;
			if (step >= span)
				return step;
		}
		double years = Math.Ceiling(span.TotalDays / 365);
		return TimeSpan.FromDays(365 * Math.Max(1, years));
	}

	/// <summary>
	/// Rounds an OLE Automation date down or up to a multiple of the step in days; NaN when it
	/// cannot be rounded.
	/// </summary>
	public static double RoundToStep(double value, double stepDays, bool up)
	{
		if (double.IsNaN(value) || double.IsInfinity(value) || !(stepDays > 0) || double.IsInfinity(stepDays))
			return double.NaN;
		// Steps of a month or more are rounded by the calendar code; only shorter steps here.
		if (stepDays >= 28)
			return double.NaN;
		double n = value / stepDays;
		n = up ? Math.Ceiling(n - 1e-9) : Math.Floor(n + 1e-9);
		return n * stepDays;
	}
}
