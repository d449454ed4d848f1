using System.Collections.Generic;
using ComponentModel = System.ComponentModel;

namespace C1.Chart.Standard
{
	/// <summary>
	/// Represents the series that renders the waterfall chart.
	/// </summary>
	public class Waterfall: Series, IWaterfall, ISeries
	{
		#region ** fields

		private ChartStyle _startStyle;
		private ChartStyle _totalStyle;
		private ChartStyle _risingStyle;
		private ChartStyle _fallingStyle;
		private ChartStyle _intermediateTotalStyle;
		private ChartStyle _connectLineStyle;

		private WaterfallHelper _impl;
		#endregion

		#region ** object model

		/// <summary>
		/// Gets or sets the label for the start bar.
		/// </summary>
		public string StartLabel{ get; set; } = "Start";

		/// <summary>
		/// Gets or sets the label for the total bar.
		/// </summary>
		public string TotalLabel { get; set; } = "Total";

		/// <summary>
		/// Initializes a new instance of the <see cref="Waterfall"/> class.
		/// </summary>
		public Waterfall()
		{
			// The helper is given this series so it can read the waterfall settings when it
			// computes values.
			_impl = new WaterfallHelper(this);
			_startStyle = new ChartStyle();
			_totalStyle = new ChartStyle();
			_risingStyle = new ChartStyle();
			_fallingStyle = new ChartStyle();
			_intermediateTotalStyle = new ChartStyle();
			_connectLineStyle = new ChartStyle();
		}

		/// <summary>
		/// Gets or sets a value indicating whether render the lines that connect each one of the bars.
		/// </summary>
		public bool ConnectorLines { get; set; }

		/// <summary>
		/// Gets or sets an array of string containing labels for intermediate total bars.
		/// </summary>
		public IList<string> IntermediateTotalLabels { get; set; }

		/// <summary>
		/// Gets or sets an array of numbers containing positions for intermediate total bars.
		/// </summary>
		public IList<int> IntermediateTotalPositions { get; set; }

		///<summary>
		/// Gets or sets a value indicating whether entity values should be handled as relative to Start.
		/// </summary>
		public bool RelativeData { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether show intermediate total bars.
		/// </summary>
		public bool ShowIntermediateTotal { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether show the total bar.
		/// </summary>
		public bool ShowTotal { get; set; }

		/// <summary>
		/// Gets or sets the optional symbolStart value, used by Start item.
		/// </summary>
		/// <value>
		/// The optional symbolStart value, used by Start item.
		/// </value>
		public double? Start { get; set; }

		/// <summary>
		/// Gets style used to render the start bar.
		/// </summary>
		public ChartStyle StartStyle
		{
			get { return _startStyle; }
		}

		/// <summary>
		/// Gets style used to render the total bar.
		/// </summary>
		public ChartStyle TotalStyle
		{
			get { return _totalStyle; }
		}

		/// <summary>
		/// Gets style used to render the rising trend bar.
		/// </summary>
		public ChartStyle RisingStyle
		{
			get { return _risingStyle; }
		}

		/// <summary>
		/// Gets style used to render the falling trend bar.
		/// </summary>
		public ChartStyle FallingStyle
		{
			get { return _fallingStyle; }
		}

		/// <summary>
		/// Gets style used to render intermediate total bar.
		/// </summary>
		public ChartStyle IntermediateTotalStyle
		{
			get { return _intermediateTotalStyle; }
		}

		/// <summary>
		/// Gets style used to render the connector line.
		/// </summary>
		public ChartStyle ConnectorLineStyle
		{
			get { return _connectLineStyle; }
		}
		#endregion

		#region ** overrides

		/// <summary>
		/// Gets the values with specified dimension.
		/// </summary>
		/// <param name="dim">The dim.</param>
		/// <returns>The values.</returns>
		[ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)]
		public override double[] GetValues(int dim)
		{
			// The raw bound values go through the helper, which adds the start, total and
			// intermediate bars.
			var BinD = base.GetValues(dim);
			return _impl.GetValues(BinD, dim);
		}

		ChartType? ISeries.ChartType
		{
			// A waterfall always renders as columns; values set through the interface are ignored.
			get { return C1.Chart.ChartType.Column; }
			set { }
		}

		int ISeries.GetLegendItemLength()
		{
			// The legend has one entry for each bar kind the helper reports, rather than a single
			// entry.
			return _impl.GetLegendItemsCount();
		}

		string ISeries.GetLegendItemName(int index)
		{
			return _impl.GetLegendItemName(index);
		}

		_Style ISeries.GetLegendItemStyle(int index)
		{
			return _impl.GetLegendStyles(index);
		}

		void IWaterfall.UpdateXItems(List<object> labels)
		{
			_impl.UpdateXItems(labels);
		}

		double[] IWaterfall.GetYValues()
		{
			return _impl.GetYValues();
		}

		bool IWaterfall.IsIntermediateTotal(int index)
		{
			return _impl.IsIntermediateTotal(index);
		}

		/// <summary>
		/// Gets style used to render the specified element.
		/// </summary>
		/// <param name="name">The name of a style.</param>
		/// <returns>The name.</returns>
		protected override _Style GetStyle(string name = null)
		{
			if (name == "Start")
			{
				// A part whose style has neither fill nor stroke returns null rather than an empty
				// style.
				if (!IsVisible(StartStyle))
				{
					return null;
				}

				return StartStyle.ToStyle();
			}
			else if (name == "Total")
			{
				if (!IsVisible(TotalStyle))
				{
					return null;
				}

				return TotalStyle.ToStyle();
			}
			else if (name == "IntermediateTotal")
			{
				if (!IsVisible(IntermediateTotalStyle))
				{
					return null;
				}

				return IntermediateTotalStyle.ToStyle();
			}
			else if (name == "Rising")
			{
				if (!IsVisible(RisingStyle))
				{
					return null;
				}

				return RisingStyle.ToStyle();
			}
			else if (name == "Falling")
			{
				if (!IsVisible(FallingStyle))
				{
					return null;
				}

				return FallingStyle.ToStyle();
			}
			else if (name == "ConnectorLine")
			{
				if (!IsVisible(ConnectorLineStyle))
				{
					return null;
				}

				return ConnectorLineStyle.ToStyle();
			}

			return base.GetStyle(name);
		}

		private bool IsVisible(ChartStyle style)
		{
			// A style counts as visible only if it sets a fill or a stroke; thickness alone is not
			// enough.
			return style != null && (style.Fill != null || style.Stroke != null);
		}

		/// <summary>
		/// Sets a style.
		/// </summary>
		/// <param name="name">Moniker to the style element.</param>
		/// <param name="style">The values.</param>
		///  <remarks>
		/// This is the generic method for styling chart elements.
		/// This method is used internally for styling chart elements.
		/// Names specific to the chart type are provided by <see cref="Series.GetStyle"/> calls. The style information is applied always in addition to element's existing appearance.
		/// </remarks>
		protected override void SetStyle(_Style style, string name)
		{
			if (name == "Start")
			{
				StartStyle.ApplyStyle(style);
			}
			else if (name == "Total")
			{
				TotalStyle.ApplyStyle(style);
			}
			else if (name == "IntermediateTotal")
			{
				IntermediateTotalStyle.ApplyStyle(style);
			}
			else if (name == "Rising")
			{
				RisingStyle.ApplyStyle(style);
			}
			else if (name == "Falling")
			{
				FallingStyle.ApplyStyle(style);
			}
			else if (name == "ConnectorLine")
			{
				ConnectorLineStyle.ApplyStyle(style);
			}
			else
			{
				// Names not listed here fall back to the base class, which takes only an unnamed
				// style.
				base.SetStyle(style, name);
			}
		}
		#endregion

		object IWaterfall.IntermediateTotalLabels
		{
			get { return IntermediateTotalLabels; }
			set
			{
				// Any value that is not an IList of strings is stored as null.
				IntermediateTotalLabels = value as IList<string>;
			}
		}
	}
}
