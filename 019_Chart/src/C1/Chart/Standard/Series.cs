using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace C1.Chart.Standard
{
	/// <summary>
	/// Represents the class that represents data visualized by the chart.
	/// </summary>
	public class Series: ISeries, IStyleProvider
	{
		#region ** fields
		/// <summary>
		/// Series lines default to a thickness of two.
		/// </summary>
		private ChartStyle _style = new ChartStyle() { StrokeThickness = 2 };
		private ChartStyle _symbolStyle = new ChartStyle();

		#endregion

		#region ** object model

		/// <summary>
		/// Gets or sets the <see cref="ChartType"/> of the <see cref="Series"/>.
		/// </summary>
		public ChartType? ChartType{ get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the series should be automatically included in the chart legend.
		/// </summary>
		public SeriesVisibility Visibility { get; set; }

		/// <summary>
		/// Gets or sets a string that will be displayed in the chart legend to identify this series.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the <see cref="Axis"/> for a series.
		/// </summary>
		public IAxis AxisX { get; set; }

		/// <summary>
		/// Gets or sets the <see cref="Axis"/> for a series.
		/// </summary>
		public IAxis AxisY { get; set; }

		/// <summary>
		/// Gets or set the <see cref="Chart"/> that raises SeriesChanged event
		/// </summary>
		public IChart Chart { get; set; }

		/// <summary>
		/// Gets the symbol marker for series.
		/// </summary>
		/// <value>
		/// The symbol marker for series.
		/// </value>
		public SymbolMarker SymbolMarker { get; set; }

		/// <summary>
		/// Gets whether has custom symbol.
		/// </summary>
		protected virtual bool HasCustomSymbol
		{
			get { return false; }
		}

		bool ISeries.HasCustomSymbol
		{
			get { return HasCustomSymbol; }
		}


		/// <summary>
		/// Gets or sets the list of objects that contain data to render in this series.
		/// </summary>
		public object DataSource { get; set; }

		/// <summary>
		/// Gets or sets the name of the property that holds values to provide corresponding values for the chart.
		/// </summary>
		/// <remarks>
		/// You can specify multiple binding values by separating them with commas.
		/// </remarks>
		public string Binding { get; set; }

		/// <summary>
		/// Gets or sets the name of the property that contains X values for the chart.
		/// </summary>
		/// <remarks>
		/// You can specify multiple binding values by separating them with commas.
		/// </remarks>
		public string BindingX { get; set; }

		/// <summary>
		/// Gets or sets the member used to determine stacking groups.
		/// </summary>
		/// <remarks>
		/// Multiple series can join the same stacking group to be rendered together.
		/// </remarks>
		public int StackingGroup { get; set; }

		/// <summary>
		/// Gets or sets a string representing a group of legend items.
		/// </summary>
		public string LegendGroup { get; set; }

		/// <summary>
		/// Gets or sets an object used to display a value next to each point.
		/// </summary>
		public IDataLabel DataLabel { get; set; }

		/// <summary>
		/// Gets the <see cref="ChartStyle"/> used to render the data markers.
		/// </summary>
		/// <value>
		/// A <see cref="ChartStyle"/>.
		/// </value>
		public ChartStyle Style
		{
			get { return _style; }
		}

		/// <summary>
		/// Gets style used to render the data point symbols.
		/// </summary>
		/// <value>
		/// A <see cref="ChartStyle"/>.
		/// </value>
		public ChartStyle SymbolStyle
		{
			get { return _symbolStyle; }
		}

		/// <summary>
		/// Gets or sets the <see cref="ChartStyle"/> used to render the alternating colors (brushes only)
		/// </summary>
		public ChartStyle AltStyle { get; set; }

		/// <summary>
		/// Gets the size of plot data.
		/// </summary>
		/// <returns>A <see cref="_Rect"/> that represents the size of the plot data.</returns>
		protected virtual _Rect? GetDataRect(_Rect currentRect)
		{
			return currentRect;
		}

		_Rect? ISeries.GetDataRect(_Rect currentRect)
		{
			return GetDataRect(currentRect);
		}

		/// <summary>
		/// Get type of chart.
		/// </summary>
		/// <returns>The chart type.</returns>
		protected virtual ChartType? GetChartType()
		{
			// Subclasses override this to fix their type; the interface getter reads this method
			// rather than the property.
			return ChartType;
		}

		ChartType? ISeries.ChartType
		{
			get { return GetChartType(); }
			// The setter writes the property, but a subclass that overrides GetChartType ignores
			// that value when reading.
			set { ChartType = value; }
		}

		/// <summary>
		/// Gets the data type.
		/// </summary>
		/// <param name="dim">The dim.</param>
		/// <returns>The data type.</returns>
		public DataType GetDataType(int dim)
		{
			// If Chart is not a FlexChart, only the series' own binding and data source are used.
			FlexChart chart = Chart as FlexChart;
			string bindingName = Helper.GetBindingByDim(dim, Binding, BindingX);
			// The chart's bindings are a fallback, used only when the series gives no binding name
			// for this dimension.
			if (string.IsNullOrEmpty(bindingName) && chart != null)
			{
				bindingName = Helper.GetBindingByDim(dim, chart.Binding, chart.BindingX);
			}

			object dataSource = DataSource;
			if (dataSource == null && chart != null)
			{
				dataSource = chart.DataSource;
			}

			return Helper.GetDataType(dataSource, bindingName);
		}

		/// <summary>
		/// Gets the item with specified index in data source.
		/// </summary>
		/// <param name="i">The index.</param>
		/// <returns>
		/// The item.
		/// </returns>
		public object GetItem(int i)
		{
			// Calling this always throws.
			throw new NotImplementedException();
		}

		/// <summary>
		/// Provides the Legend with the item label for the series.
		/// </summary>
		/// <param name="index">Index of the item in this series.</param>
		/// <returns>A string suitable to use as a label.</returns>
		public string GetLegendItemGroup(int index)
		{
			return null;
		}

		/// <summary>
		/// Gets the object to represent the legend item that is part of a particular series at the given index.
		/// </summary>
		/// <param name="index">Index of the legend entry.</param>
		/// <param name="sz">The size returned from Size.</param>
		/// <returns>
		/// The object to represent the legend item in the series at a given index.
		/// </returns>
		public object GetLegendItemImageSource(int index, ref _Size sz)
		{
			return null;
		}

		/// <summary>
		/// Gets the base length of the series data.
		/// </summary>
		/// <returns>
		/// The number of items the series exposes to the legend.
		/// </returns>
		public int GetLegendItemLength()
		{
			// A plain series contributes exactly one legend entry.
			return 1;
		}

		/// <summary>
		/// Provides the Legend with the item label for the series.
		/// </summary>
		/// <param name="index">Index of the item in this series.</param>
		/// <returns>
		/// A string suitable to use as a label including any named references (e.g. "{0}" or "{1}" ) which should indicate
		/// substitution parameters that you may supply through a repeated numbered parameter.
		/// </returns>
		public string GetLegendItemName(int index)
		{
			return Name;
		}

		/// <summary>
		/// Gets the style of series item displayed in legend.
		/// </summary>
		/// <param name="index">Index of the item in this series.</param>
		/// <returns>
		/// A <see cref="_Style"/> object.
		/// </returns>
		public _Style GetLegendItemStyle(int index)
		{
			return null;
		}

		/// <summary>
		/// Gets style used to render the specified element.
		/// </summary>
		/// <param name="name">The name of a style.</param>
		/// <returns>
		/// The name.
		/// </returns>
		protected virtual _Style GetStyle(string name = null)
		{
			if (name == "AltStyle")
			{
				// AltStyle is optional, so this returns null when it is unset.
				return AltStyle?.ToStyle();
			}
			else if (name == "Symbol")
			{
				return SymbolStyle.ToStyle();
			}

			// Any unknown name, null included, falls back to the main series style.
			return Style.ToStyle();
		}

		_Style IStyleProvider.GetStyle(string name)
		{
			return GetStyle(name);
		}

		/// <summary>
		/// Gets the values with specified dimension.
		/// </summary>
		/// <param name="dim">The dimension.</param>
		/// <returns>The values.</returns>
		public virtual double[] GetValues(int dim)
		{
			// Values are loaded once for each dimension and then kept in the cache until SetValues
			// replaces them.
			if (!data.ContainsKey(dim))
			{
				// A null result is cached too, so a failed lookup is not retried.
				HandleValues(dim);
			}

			double[] values; 
			if (data.TryGetValue(dim,out values))
			{
				return values;
			}

			return null;
		}

		private void HandleValues(int dim)
		{
			FlexChart chart = Chart as FlexChart;
			// The series' own data source takes precedence over the chart's.
			object dataSource = DataSource == null ? chart?.DataSource : DataSource;
			string bindingName = Helper.GetBindingByDim(dim, Binding, BindingX);
			if (string.IsNullOrEmpty(bindingName))
			{
				// This dereferences chart with no null check, so a series without a binding whose
				// Chart is not a FlexChart throws here.
				bindingName = Helper.GetBindingByDim(dim, chart.Binding, chart.BindingX);
			}

			data[dim] = Helper.GetValues(dataSource, bindingName);
		}

		/// <summary>
		/// Gets the data source to use for this series(if current series doesnot have data source,
		/// then use chart data source).
		/// </summary>
		/// <returns>The data source.</returns>
		protected virtual IEnumerable GetDataSource()
		{
			var chart = Chart as FlexChart;
			object dataSource = DataSource == null ? chart?.DataSource : DataSource;
			return Helper.GetEnumerable(dataSource);
		}

		/// <summary>
		/// Gets the binding with specified index to use for this series(if current series doesnot have binding,
		/// then use chart binging).
		/// </summary>
		/// <returns>The binding.</returns>
		protected virtual string GetBindingX()
		{
			if (!string.IsNullOrEmpty(BindingX))
			{
				return BindingX;
			}

			// When BindingX is empty, this requires Chart to be a FlexChart; otherwise it throws.
			return (Chart as FlexChart).BindingX;
		}

		/// <summary>
		/// Gets the binding to use for this series(if current series doesnot have binding,
		/// then use chart binging).
		/// </summary>
		/// <returns>The binding.</returns>
		protected virtual string GetBinding()
		{
			if (!string.IsNullOrEmpty(Binding))
			{
				return Binding;
			}

			// When Binding is empty, this requires Chart to be a FlexChart; otherwise it throws.
			return (Chart as FlexChart).Binding;
		}

		/// <summary>
		/// Sets the data values with specified index.
		/// </summary>
		/// <param name="dim">The dimension.</param>
		/// <param name="values">The data values.</param>
		public void SetValues(int dim, double[] values)
		{
			// Values set here override the bound data for this dimension, and GetValues will not
			// reload them.
			data[dim] = values;
		}

		void ISeries.OnRendered(IRenderEngine engine)
		{
		}

		bool ISeries.OnRendering(IRenderEngine engine)
		{
			// Returning true lets the rendering go ahead.
			return true;
		}

		/// <summary>
		/// Override in the sub class, to do something after render symbol.
		/// </summary>
		/// <param name="engine">The render engine.</param>
		/// <param name="i">The index of data points.</param>
		/// <param name="x">The x value of the data points.</param>
		/// <param name="y">The y value of the data points.</param>
		protected virtual void OnSymbolRendered(IRenderEngine engine, int i, double x, double y)
		{
		}

		void ISeries.OnSymbolRendered(IRenderEngine engine, int i, double x, double y)
		{
			OnSymbolRendered(engine, i, x, y);
		}

		bool ISeries.OnSymbolRendering(IRenderEngine engine, int i, double x, double y)
		{
			return true;
		}

		void IStyleProvider.SetStyle(_Style style, string name)
		{
			SetStyle(style, name);
		}

		/// <summary>
		/// Sets a style.
		/// </summary>
		/// <param name="name">Moniker to the style element.</param>
		/// <param name="style">The values.</param>
		///  <remarks>
		/// This is the generic method for styling chart elements.
		/// This method is used internally for styling chart elements.
		/// Names specific to the chart type are provided by <see cref="GetStyle"/> calls. The style information is applied always in addition to element's existing appearance.
		/// </remarks>
		protected virtual void SetStyle(_Style style, string name)
		{
			// The base class takes only an unnamed style; styles with other names are ignored here
			// unless a subclass handles them.
			if (string.IsNullOrEmpty(name))
			{
				Style.ApplyStyle(style);
			}
		}
		#endregion

		/// <summary>
		/// Gets or sets the symbol size.
		/// </summary>
		public int SymbolSize { get; set; } = 10;

		/// <summary>
		/// A dictionary containing data values associated with specific dimensions to allow for multiple data configurations.
		/// </summary>
		protected Dictionary<int, double[]> data = new Dictionary<int, double[]>();
	}
}
