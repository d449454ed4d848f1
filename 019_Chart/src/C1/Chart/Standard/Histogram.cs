namespace C1.Chart.Standard
{
	/// <summary>
	/// Represents the <see cref="Series"/> that renders the histogram.
	/// </summary>
	public class Histogram : Series, IHistogramSeries, IDistributionSeries
	{
		#region ** fields

		private ChartStyle _frequencyPolygonStyle;
		private HistogramCalculator _histogram;

		private NormalCurve _normalCurve;
		#endregion

		#region ** object model

		/// <summary>
		/// Gets or sets the appearance of histogram.
		/// </summary>
		public HistogramAppearance HistogramAppearance { get; set; } = HistogramAppearance.Histogram;

		/// <summary>
		/// Initializes a new instance of the <see cref="Histogram"/> class.
		/// </summary>
		public Histogram()
			: base()
		{
			_normalCurve = new NormalCurve();
			_histogram = new HistogramCalculator();
			_frequencyPolygonStyle = new ChartStyle();
		}
				/// <summary>
				/// Both dimensions come from the series' X values (dim 1), which are passed as x
				/// and y data, so the histogram is recomputed from scratch on every call.
				/// </summary>
				public override double[] GetValues(int dim)
		{
			double[] vx = base.GetValues(1);
			// The calculator is rerun on each GetValues call, so asking for dim 0 and then dim 1
			// bins the same data twice.
			_histogram.CumulativeMode = CumulativeMode;
			HistCalc(vx, vx);

			// Dim 0 gives the bar heights and dim 1 the bin positions; any other dimension yields
			// null.
			if (dim == 0)
			{
				// This reads the calculator's own CumulativeMode, which is copied from this series'
				// CumulativeMode property before the calculation above.
				return !_histogram.CumulativeMode
					? _histogram.YVals : _histogram.CumulativeValues;
			}
			else if (dim == 1)
			{
				return _histogram.XVals;
			}

			return null;
		}

		private void HistCalc(double[] xData, double[] yData)
		{
			// The interface ChartType resolves through GetChartType, which this class overrides,
			// so it is always Histogram here.
			_histogram.Calculate(xData, yData, ((ISeries)this).ChartType, null);
		}
		#endregion

		#region ** overrides
		#endregion

		/// <summary>
		/// Get type of the chart.
		/// </summary>
		/// <returns>The chart type</returns>
		protected override ChartType? GetChartType()
		{
			return C1.Chart.ChartType.Histogram;
		}

		/// <summary>
		/// This exposes the same NormalCurve instance that the public property returns.
		/// </summary>
		INormalCurve IHistogramSeries.NormalCurve
		{
			get { return NormalCurve; }
		}

		/// <summary>
		/// Gets or sets a value that indicates whether to display cumulative histogram.
		/// </summary>
		public bool CumulativeMode { get; set; }

		/// <summary>
		/// Gets or sets the bin width.
		/// </summary>
		public double BinWidth
		{
			get
			{
				return _histogram.BinWidth;
			}
			set
			{
				// The bin width lives only in the calculator and is not stored on the series.
				_histogram.BinWidth = value;
			}
		}

		/// <summary>
		/// Gets the properties of prediction normal curve.
		/// </summary>
		public NormalCurve NormalCurve
		{
			get { return _normalCurve; }
		}

		/// <summary>
		/// Gets the style of frequency polygon line.
		/// </summary>
		public ChartStyle FrequencyPolygonStyle
		{
			get { return _frequencyPolygonStyle; }
		}

		/// <summary>
		/// Gets style used to render the specified element.
		/// </summary>
		/// <param name="name">The name of a style.</param>
		/// <returns>
		/// The style.
		/// </returns>
		protected override _Style GetStyle(string name = null)
		{
			// A hidden normal curve yields null even when its style exists, which lets the
			// renderer skip drawing it.
			if (name == "NormalCurve" && NormalCurve != null)
			{
				var style = ((IStyleProvider)NormalCurve).GetStyle(null);
				if (style != null && NormalCurve.Visible)
				{
					return style;
				}

				return null;
			}
			else if (name == "FrequencyPolygon" && FrequencyPolygonStyle != null)
			{
				// A new style object is built on every call from the frequency polygon ChartStyle.
				return FrequencyPolygonStyle.ToStyle();
			}

			return base.GetStyle(name);
		}
	}
}
