using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace C1.Chart.Plotters
{
	/// <summary>
	/// Specifies what a plotter draws.
	/// </summary>
	[Flags]
	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum PlotterFlags
	{
		None = 0,
		/// <summary>Symbols at the data points.</summary>
		Symbols = 1,
		/// <summary>Lines between the data points.</summary>
		Lines = 2,
		/// <summary>The lines are splines.</summary>
		Splines = 4,
		/// <summary>The lines are steps.</summary>
		Step = 8,
		/// <summary>Financial items are drawn as candles.</summary>
		Candle = 16
	}

	/// <summary>
	/// Draws the series of one kind of chart.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public interface IPlotter
	{
		/// <summary>
		/// Gets or sets the hit tester that takes the hit areas of the plotted elements.
		/// </summary>
		HitTester HitTester { get; set; }

		/// <summary>
		/// Widens the data limits as the plotted elements need.
		/// </summary>
		_Rect AdjustLimits(_Rect a, DataType? dt_x, DataType? dt_y);

		/// <summary>
		/// Called once the plot area is laid out.
		/// </summary>
		void AdjustLayout();

		/// <summary>
		/// Draws a series.
		/// </summary>
		void PlotSeries(IRenderEngine engine, ISeries series);

		/// <summary>
		/// Removes the data of the previous rendering.
		/// </summary>
		void Clear();
	}

	/// <summary>
	/// The base of the plotters: data access, conversion, styles and stacking shared by all chart
	/// types.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class BasePlotter : IPlotter
	{
		private IChart _chart;
		private DataInfo _dataInfo;

		/// <summary>
		/// The running positive stacked sums by x value.
		/// </summary>
		protected Dictionary<double, double> stackPos = new Dictionary<double, double>();

		/// <summary>
		/// The running negative stacked sums by x value.
		/// </summary>
		protected Dictionary<double, double> stackNeg = new Dictionary<double, double>();

		/// <summary>
		/// Initializes a new plotter for the given chart and data info.
		/// </summary>
		public BasePlotter(IChart chart, DataInfo info)
		{
			_chart = chart;
			_dataInfo = info;
		}

		/// <summary>
		/// Gets the chart.
		/// </summary>
		public IChart Chart
		{
			get { return _chart; }
		}

		/// <summary>
		/// Gets the data info of the chart.
		/// </summary>
		public DataInfo DataInfo
		{
			get { return _dataInfo; }
		}

		/// <summary>
		/// Gets or sets what the plotter draws.
		/// </summary>
		public PlotterFlags Flags { get; set; }

		/// <summary>
		/// Gets or sets the hit tester.
		/// </summary>
		public HitTester HitTester { get; set; }

		/// <summary>
		/// Widens the data limits as the plotted elements need; the base keeps them.
		/// </summary>
		public virtual _Rect AdjustLimits(_Rect plotRect)
		{
			return plotRect;
		}

		_Rect IPlotter.AdjustLimits(_Rect a, DataType? dt_x, DataType? dt_y)
		{
			return AdjustLimits(a);
		}

		/// <summary>
		/// Called once the plot area is laid out.
		/// </summary>
		public virtual void AdjustLayout()
		{
		}

		/// <summary>
		/// Draws a series.
		/// </summary>
		public virtual void PlotSeries(IRenderEngine engine, ISeries series)
		{
		}

		/// <summary>
		/// Removes the stacked sums of the previous rendering.
		/// </summary>
		public virtual void Clear()
		{
			stackPos.Clear();
			stackNeg.Clear();
		}

		/// <summary>
		/// Gets the series of the chart.
		/// </summary>
		protected IList<ISeries> GetSeries()
		{
			return Chart.Series;
		}

		/// <summary>
		/// Gets the X axis of a series, its own or the chart's.
		/// </summary>
		protected IAxis GetAxisX(ISeries series)
		{
			return series != null && series.AxisX != null ? series.AxisX : Chart.AxisX;
		}

		/// <summary>
		/// Gets the Y axis of a series, its own or the chart's.
		/// </summary>
		protected IAxis GetAxisY(ISeries series)
		{
			return series != null && series.AxisY != null ? series.AxisY : Chart.AxisY;
		}

		/// <summary>
		/// Gets the function that gives the horizontal pixel of a point (x, y) in data values.
		/// On a rotated chart the caller passes the value first.
		/// </summary>
		protected Func<double, double, double> GetConvertFuncX(IAxis axisX, IAxis axisY)
		{
			var radar = Chart as IRadarChart;
			if (radar != null)
			{
				return (x, y) => radar.Convert(new _Point(x, y)).X;
			}
			return (x, y) => axisX.Convert(x);
		}

		/// <summary>
		/// Gets the function that gives the vertical pixel of a point (x, y) in data values.
		/// </summary>
		protected Func<double, double, double> GetConvertFuncY(IAxis axisX, IAxis axisY)
		{
			var radar = Chart as IRadarChart;
			if (radar != null)
			{
				return (x, y) => radar.Convert(new _Point(x, y)).Y;
			}
			return (x, y) => axisY.Convert(y);
		}

		/// <summary>
		/// Gets the rectangle the series is clipped to: the horizontal extent of the horizontal
		/// axis and the vertical extent of the vertical one.
		/// </summary>
		protected _Rect GetClipRect(IAxis axisX, IAxis axisY)
		{
			var plot = Chart.GetPlotRect();
			if (Chart is IRadarChart || axisX == null || axisY == null)
				return plot;

			IAxis hor = axisX.AxisType == AxisType.X ? axisX : axisY;
			IAxis ver = axisX.AxisType == AxisType.X ? axisY : axisX;
			_Rect rh = hor.Rect;
			_Rect rv = ver.Rect;
			if (rh == _Rect.Empty || rv == _Rect.Empty || rh.Width <= 0 || rv.Height <= 0)
				return plot;
			return new _Rect(rh.Left, rv.Top, rh.Width, rv.Height);
		}

		/// <summary>
		/// Applies the animation of an animated chart to the values.
		/// </summary>
		protected double[] TransformValues(double[] vals, AxisType axisType, ISeries series)
		{
			var animated = Chart as IAnimatedChart;
			if (vals != null && animated != null && animated.IsAnimating)
			{
				return animated.TransformValues(vals, axisType, series);
			}
			return vals;
		}

		/// <summary>
		/// Gets the main style of a series; never null.
		/// </summary>
		protected _Style GetStyle(ISeries series)
		{
			var provider = series as IStyleProvider;
			var style = provider != null ? provider.GetStyle(null) : null;
			return style ?? new _Style();
		}

		/// <summary>
		/// Gets the style of the selected point of a series, or null when no point of it is
		/// selected.
		/// </summary>
		protected _Style GetSelectedSymStyle(ISeries series)
		{
			if (Chart.SelectionMode == ChartSelectionMode.Point && Chart.SelectedSeries == series)
			{
				var style = Chart.GetStyle("Selected");
				return style != null ? style.Clone() : null;
			}
			return null;
		}

		/// <summary>
		/// Gets whether the series is the selected one in series selection mode.
		/// </summary>
		protected bool IsSelected(ISeries series)
		{
			return Chart.SelectionMode == ChartSelectionMode.Series && Chart.SelectedSeries == series;
		}

		/// <summary>
		/// Gets whether the series has a chart type of its own, other than the chart's.
		/// </summary>
		protected bool IsCustomChartType(ISeries series)
		{
			return series.ChartType != null && series.ChartType.Value != Chart.ChartType;
		}

		/// <summary>
		/// Makes a palette color partly transparent, unless the chart asks for the palette as is.
		/// </summary>
		protected virtual object AddTransparency(object fill)
		{
			var metrics = Chart as IMetricProvider;
			if (metrics != null && metrics.GetMetric("CustomPalette") == 1)
				return fill;
			if (fill is int)
				fill = RenderUtils.SetOpacity(fill, 0.7);
			return fill;
		}

		/// <summary>
		/// Gets a chart option, or the default when the chart has no such option of type T.
		/// </summary>
		protected T GetOption<T>(string name, T defaultValue = default(T))
		{
			return ChartOptionReader.GetOption<T>(Chart, name, defaultValue);
		}

		/// <summary>
		/// Counts the visible series of the given chart types for each axis. Row 0 holds the count
		/// for each axis index, and row 1 the running slot index, which starts at 0.
		/// </summary>
		protected int[,] SeriesPerAxisCalc(params ChartType[] types)
		{
			var axes = Chart.GetAxes();
			int n = Math.Max(2, axes.Count);
			var counts = new int[2, n];
			foreach (var ser in Chart.Series)
			{
				if (ser.Visibility == SeriesVisibility.Hidden || ser.Visibility == SeriesVisibility.Legend)
					continue;
				var type = ser.ChartType ?? Chart.ChartType;
				if (Array.IndexOf(types, type) < 0)
					continue;
				int ix = ser.AxisX == null ? 0 : axes.IndexOf(ser.AxisX);
				int iy = ser.AxisY == null ? 1 : axes.IndexOf(ser.AxisY);
				if (ix >= 0)
					counts[0, ix]++;
				if (iy >= 0 && iy != ix)
					counts[0, iy]++;
			}
			return counts;
		}
	}
}
