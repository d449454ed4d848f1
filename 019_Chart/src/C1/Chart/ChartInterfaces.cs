using System;
using System.Collections;
using System.Collections.Generic;

namespace C1.Chart
{
	/// <summary>
	/// Gives and takes the styles of the chart elements by name.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IStyleProvider
	{
		/// <summary>
		/// Gets the style of the element with the given name, or of the object itself for null.
		/// </summary>
		_Style GetStyle(string name = null);

		/// <summary>
		/// Sets the style of the element with the given name.
		/// </summary>
		void SetStyle(_Style style, string name);
	}

	/// <summary>
	/// Gives the palette colors.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IPalette
	{
		/// <summary>
		/// Gets the color with the given index; the palette repeats.
		/// </summary>
		object GetColor(int index);
	}

	/// <summary>
	/// Converts brushes to and from strings.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IBrushConverter
	{
		string Convert(object brush);

		object ConvertBack(string str);
	}

	/// <summary>
	/// Converts fonts to and from their name, size and style.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IFontConverter
	{
		(string fontName, double fontSize, int fontStyle) Convert(object f);

		object ConvertBack(string fontName, double fontSize, int fontStyle);
	}

	/// <summary>
	/// Keeps named numeric settings of a chart.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IMetricProvider
	{
		double GetMetric(string name);

		void SetMetric(string name, double value);
	}

	/// <summary>
	/// A font given by its name and size.
	/// </summary>
	public interface IFont
	{
		string FontName { get; }

		double FontSize { get; }
	}

	/// <summary>
	/// The members shared by all charts.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IChartBase : IStyleProvider, IPalette, IBrushConverter
	{
		string Header { get; set; }

		string Footer { get; set; }

		ILegend Legend { get; }

		int SelectedIndex { get; }

		ChartSelectionMode SelectionMode { get; }

		_Margin GetMargin();

		void OnRendering(IRenderEngine engine, double x, double y);

		void OnRendered(IRenderEngine engine, double x, double y);
	}

	/// <summary>
	/// A Cartesian chart.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IChart : IChartBase
	{
		ChartType ChartType { get; set; }

		Stacking Stacking { get; set; }

		IAxis AxisX { get; }

		IAxis AxisY { get; }

		IDataLabel DataLabel { get; }

		IList<ISeries> Series { get; set; }

		ISeries SelectedSeries { get; }

		ISeries CreateSeries();

		List<IAxis> GetAxes();

		object GetOption(string name);

		IList<IPlotArea> GetPlotAreas();

		_Margin GetPlotMargin();

		_Rect GetPlotRect();

		List<object> GetXItems();

		bool IsRotated();

		void OnRenderingData(IRenderEngine engine);

		bool OnLabelRendering(IRenderEngine engine, ref string text, ISeries series, int pointIndex, ref double x, ref double y);

		void OnLabelRendered(IRenderEngine engine, string text, ISeries series, int pointIndex, double x, double y);
	}

	/// <summary>
	/// A radar (polar) chart.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IRadarChart : IChart
	{
		_Point Center { get; }

		double Radius { get; }

		double StartAngle { get; set; }

		bool Reversed { get; }

		bool IsPolar { get; }

		_Point Convert(_Point p);

		double ConvertAngle(double a);
	}

	/// <summary>
	/// A pie chart.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IPieChart : IChartBase
	{
		IPieDataLabel DataLabel { get; }

		double StartAngle { get; }

		double InnerRadius { get; }

		double Offset { get; }

		bool Reversed { get; }

		double SelectedItemOffset { get; }

		Position SelectedItemPosition { get; }

		double[] GetValues();

		string[] GetNames();

		string[] GetLegendLabels();

		object GetItem(int index);

		double GetSum();

		bool OnSliceRendering(IRenderEngine engine, double x, double y, int index, double w, double h, double minWidth, double minHeight);

		void OnSliceRendered(IRenderEngine engine, double x, double y, int index, double w, double h, double minWidth, double minHeight);

		bool OnLabelRendering(IRenderEngine engine, ref string text, double x, double y, int index, double w, double h, double halign, double valign);

		void OnLabelRendered(IRenderEngine engine, string text, double x, double y, int index, double w, double h, double halign, double valign);
	}

	/// <summary>
	/// A pie chart that shows several pies, one for each group of values.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IMultiPieChart : IPieChart
	{
		int NGroups { get; }

		double[] GetValues(int group);

		string GetGroupName(int group);
	}

	/// <summary>
	/// A sunburst chart.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface ISunburst : IPieChart
	{
		TreeItem GetTreeItem(int index);
	}

	/// <summary>
	/// A tree map.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface ITreeMap : IChartBase
	{
		IEnumerable Items { get; }

		string Binding { get; }

		string BindingName { get; }

		string ChildItemsPath { get; }

		TreeMapType ChartType { get; }

		IDataLabel DataLabel { get; }

		int MaxDepth { get; }

		object SelectedItem { get; }

		string[] GetLegendLabels();

		bool OnLabelRendering(IRenderEngine engine, ref string content, object item, _Point rect);

		void OnLabelRendered(IRenderEngine engine, string content, object item, _Point rect);

		void OnNodeRendering(IRenderEngine engine, object item, double x, double y, double width, double height, int level, bool label);

		void OnNodeRendered(IRenderEngine engine, object item, double x, double y, double width, double height, int level, bool label);
	}

	/// <summary>
	/// A renderer of a chart.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IRenderer
	{
		void Render(IRenderEngine engine, double x, double y, double w, double h);
	}

	/// <summary>
	/// A data series.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface ISeries
	{
		ChartType? ChartType { get; set; }

		SeriesVisibility Visibility { get; }

		string Name { get; }

		IAxis AxisX { get; }

		IAxis AxisY { get; }

		IChart Chart { get; set; }

		SymbolMarker SymbolMarker { get; }

		int SymbolSize { get; }

		bool HasCustomSymbol { get; }

		object DataSource { get; }

		string Binding { get; }

		string BindingX { get; }

		int StackingGroup { get; }

		string LegendGroup { get; }

		IDataLabel DataLabel { get; }

		_Rect? GetDataRect(_Rect currentRect);

		DataType GetDataType(int dim);

		object GetItem(int i);

		double[] GetValues(int dim);

		void SetValues(int dim, double[] values);

		string GetLegendItemGroup(int index);

		object GetLegendItemImageSource(int index, ref _Size sz);

		int GetLegendItemLength();

		string GetLegendItemName(int index);

		_Style GetLegendItemStyle(int index);

		bool OnRendering(IRenderEngine engine);

		void OnRendered(IRenderEngine engine);

		bool OnSymbolRendering(IRenderEngine engine, int i, double x, double y);

		void OnSymbolRendered(IRenderEngine engine, int i, double x, double y);
	}

	/// <summary>
	/// A series that gives the chart type of each of its legend items.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface ILegendItemsProvider
	{
		ChartType GetChartType(int index);
	}

	/// <summary>
	/// A series that decides which of its points get data labels.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IDataLabelProvider
	{
		bool IsDataLabel(DataPoint dp);
	}

	/// <summary>
	/// A break-even series.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IBreakEven : ISeries, ILegendItemsProvider
	{
		double FixedCost { get; }

		double VariableCost { get; }

		double SalesPrice { get; }
	}

	/// <summary>
	/// A box-and-whisker series.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IBoxWhisker : ISeries
	{
		double GroupWidth { get; }

		double GapWidth { get; }

		bool ShowMeanLine { get; }

		bool ShowMeanMarks { get; }

		bool ShowInnerPoints { get; }

		bool ShowOutliers { get; }

		QuartileCalculation QuartileCalculation { get; }

		List<object> UpdateXItems(List<object> items);

		int GetXItemCount();

		List<BoxData> GetBoxData();
	}

	/// <summary>
	/// A waterfall series.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IWaterfall : ISeries, IStyleProvider
	{
		bool ConnectorLines { get; }

		bool RelativeData { get; }

		bool ShowTotal { get; }

		bool ShowIntermediateTotal { get; }

		double? Start { get; }

		string StartLabel { get; }

		string TotalLabel { get; }

		IList<int> IntermediateTotalPositions { get; }

		object IntermediateTotalLabels { get; set; }

		void UpdateXItems(List<object> labels);

		double[] GetYValues();

		bool IsIntermediateTotal(int index);
	}

	/// <summary>
	/// A series binned into a distribution.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IDistributionSeries
	{
		double BinWidth { get; }
	}

	/// <summary>
	/// A histogram series.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IHistogramSeries
	{
		INormalCurve NormalCurve { get; }

		HistogramAppearance HistogramAppearance { get; }

		bool CumulativeMode { get; }

		double BinWidth { get; }
	}

	/// <summary>
	/// A histogram series with labelled ranges as bins.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IRangedHistogramSeries : IDistributionSeries
	{
		string[] GetXLabels();
	}

	/// <summary>
	/// The normal curve of a histogram.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface INormalCurve
	{
		bool Visible { get; }
	}

	/// <summary>
	/// A chart axis.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IAxis
	{
		IChart Chart { get; set; }

		AxisType AxisType { get; }

		Position Position { get; }

		bool Reversed { get; }

		double Origin { get; }

		bool Labels { get; }

		bool MajorGrid { get; }

		TickMark MajorTickMarks { get; }

		double MajorUnit { get; }

		bool MinorGrid { get; }

		TickMark MinorTickMarks { get; }

		double MinorUnit { get; }

		bool AxisLine { get; }

		AxisLabelAlignment LabelAlignment { get; }

		double LogBase { get; }

		double Min { get; }

		double Max { get; }

		double LabelAngle { get; }

		string Format { get; }

		string Title { get; }

		OverlappingLabels OverlappingLabels { get; }

		int StaggeredLines { get; }

		int TickLength { get; }

		_Size AnnoSize { get; set; }

		bool HasOrigin { get; set; }

		_Size DesiredSize { get; set; }

		_Rect Rect { get; }

		Dictionary<double, string> CustomLabels { get; set; }

		IEnumerable ItemsSource { get; }

		string Binding { get; }

		string PlotAreaName { get; }

		string GroupNames { get; }

		string GroupItemsPath { get; }

		AxisGroupSeparator GroupSeparator { get; }

		IAxisGroupProvider GroupProvider { get; }

		AxisLabelAlignment GroupTitleAlignment { get; }

		int GroupVisibilityLevel { get; }

		bool LabelMin { get; }

		bool LabelMax { get; }

		TimeUnits TimeUnit { get; }

		double Convert(double val);

		double ConvertBack(double val);

		string FormatValue(double value);

		_Style GetGroupStyle();

		double GetHeight(IRenderEngine engine, double maxWidth);

		double GetMax();

		double GetMin();

		_Style GetStyle(string name = null);

		List<double> GetValues();

		void Layout(_Rect axisRect, _Rect plotRect);

		void Render(IRenderEngine engine);

		void RenderPolar(IRenderEngine engine, IRadarChart radarChart);

		void SetChartType(ChartType? type);

		void SetCustomConversion(Func<double, double, double, double> convert, Func<double, double, double, double> convertBack);

		void SetGroupStyle(_Style style);

		void SetStyle(_Style style, string name);

		void UpdateActualLimits(DataType? dataType, double dataMin, double dataMax, List<string> labels = null, List<double> values = null);
	}

	/// <summary>
	/// An axis with a label formatter and a rotated title.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IAxis2 : IAxis
	{
		/// <summary>
		/// Gets the formatter of the labels, or null for the Format string alone.
		/// </summary>
		ICustomFormatter Formatter { get; }

		/// <summary>
		/// Gets whether the limits are rounded to the major unit.
		/// </summary>
		bool RoundLimits { get; }

		/// <summary>
		/// Gets the angle of the title in degrees, or NaN for the default.
		/// </summary>
		double TitleAngle { get; }
	}

	/// <summary>
	/// A plot area of a chart with several plot areas.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IPlotArea
	{
		string Name { get; }

		int Row { get; }

		int Column { get; }

		GridLength Width { get; }

		GridLength Height { get; }

		_Rect Rect { get; set; }
	}

	/// <summary>
	/// The legend of a chart.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface ILegend : IStyleProvider
	{
		Position Position { get; set; }

		string Title { get; }

		Orientation Orientation { get; }

		bool Reversed { get; }

		TextWrapping TextWrapping { get; }

		int ItemMaxWidth { get; }

		_Size GetDesiredSize(IRenderEngine engine, double maxWidth, double maxHeight);

		Position GetPosition(double width, double height);

		int HitTest(double x, double y);

		void Render(IRenderEngine engine, Position position, _Rect rect);
	}

	/// <summary>
	/// A legend that can scroll.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IScrollableLegend
	{
		LegendScrollBars ScrollBars { get; }

		_Size ScrollBarSize { get; }

		int ScrollPosition { get; }

		void ShowScrollBar(_Rect rect, int min, int max, int largeChange);

		void HideScrollBar();
	}

	/// <summary>
	/// The data labels of a Cartesian chart or a series.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IDataLabel : IStyleProvider
	{
		string Content { get; set; }

		bool Border { get; set; }

		bool ConnectingLine { get; set; }

		int Offset { get; set; }

		LabelPosition Position { get; set; }

		LabelOverlapping Overlapping { get; }

		LabelOverlappingOptions OverlappingOptions { get; }

		ContentOptions ContentOptions { get; }

		int MaxAutoLabels { get; }

		int Angle { get; }

		int MaxWidth { get; }

		int MaxLines { get; }
	}

	/// <summary>
	/// The data labels of a pie chart.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IPieDataLabel : IStyleProvider
	{
		string Content { get; set; }

		bool Border { get; set; }

		bool ConnectingLine { get; set; }

		int Offset { get; set; }

		PieLabelPosition Position { get; set; }

		PieLabelOverlapping Overlapping { get; }
	}

	/// <summary>
	/// An area of the chart that can be hit by a point.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IHitArea
	{
		object Tag { get; set; }

		bool Contains(_Point pt);

		double Distance(_Point pt);
	}

	/// <summary>
	/// A named range of values.
	/// </summary>
	public interface IRange
	{
		string Name { get; }

		double Min { get; }

		double Max { get; }
	}

	/// <summary>
	/// Gives the groups of an axis.
	/// </summary>
	public interface IAxisGroupProvider
	{
		/// <summary>
		/// Gets the number of group levels for the given data range.
		/// </summary>
		int GetLevels(IRange range);

		/// <summary>
		/// Gets the groups of a level (1 is the innermost) for the given data range.
		/// </summary>
		IEnumerable<IRange> GetRanges(IRange range, int level);
	}

	/// <summary>
	/// Gives the headers of the group levels of an axis; level 0 is the level of the labels.
	/// </summary>
	public interface IAxisGroupHeaderProvider
	{
		string GetHeader(int level);
	}

	/// <summary>
	/// Formats the label of an axis value.
	/// </summary>
	public interface IFormatValue
	{
		string Format(double value);
	}

	/// <summary>
	/// An element that takes part in its own rendering.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface ICustomRendering
	{
		/// <summary>
		/// Called before the element is drawn; false cancels the drawing.
		/// </summary>
		bool OnRendering(IRenderEngine engine);

		/// <summary>
		/// Called after the element is drawn.
		/// </summary>
		void OnRendered(IRenderEngine engine);
	}

	/// <summary>
	/// A chart that adjusts the style of an element before it is used.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IStyleConverter
	{
		void Convert(object element, _Style style, string name);
	}

	/// <summary>
	/// The error bars of a series.
	/// </summary>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IErrorBar : ISeries
	{
		ErrorBarDirection Direction { get; }

		ErrorAmount ErrorAmount { get; }

		double ErrorValue { get; }

		double CustomPlusErrorValue { get; }

		double CustomMinusErrorValue { get; }

		ErrorBarEndStyle EndStyle { get; }
	}
}
