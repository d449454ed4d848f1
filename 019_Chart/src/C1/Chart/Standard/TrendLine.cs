using System;
using System.Linq;

namespace C1.Chart.Standard
{
	/// <summary>
	/// Represents series that contains trend line.
	/// </summary>
	public class TrendLine : Series, IDataLabelProvider
	{
		#region ** fields
		private TrendLineCalculator _trend;
		#endregion

		#region ** object model

		/// <summary>
		/// Initializes a new instance of the <see cref="TrendLine"/> class.
		/// </summary>
		public TrendLine()
			: base()
		{
			_trend = new TrendLineCalculator();
		}

		/// <summary>
		/// Gets or sets the type of the fit.
		/// </summary>
		public FitType FitType
		{
			get
			{
				// The fit settings are kept in the calculator; the series only passes them
				// through.
				return _trend.FitType;
			}
			set
			{
				_trend.FitType = value;
			}
		}

		/// <summary>
		/// Gets or sets the trendline order.
		/// </summary>
		/// <value>
		/// The trendline order.
		/// </value>
		public int Order
		{
			get
			{
				return _trend.Order;
			}
			set
			{
				_trend.Order = value;
			}
		}

		/// <summary>
		/// Gets or sets the number of predicted points.
		/// </summary>
		public int SampleCount
		{
			get
			{
				return _trend.SampleCount;
			}
			set
			{
				_trend.SampleCount = value;
			}
		}

		/// <summary>
		/// Gets or sets the minimum allowed value on horizontal axis for calculations.
		/// </summary>
		public double MinX
		{
			get
			{
				return _trend.MinX;
			}
			set
			{
				_trend.MinX = value;
			}
		}

		/// <summary>
		/// Gets or sets the maximum allowed value on horizontal axis for calculations.
		/// </summary>
		public double MaxX
		{
			get
			{
				return _trend.MaxX;
			}
			set
			{
				_trend.MaxX = value;
			}
		}

		/// <summary>
		/// Gets the coefficients of source series based on polynomial or Fourier fit.
		/// </summary>
		public double[] Coefficients
		{
			get
			{
				// These coefficients reflect the most recent GetValues call.
				return _trend.Coeffs;
			}
		}
		#endregion

		/// <summary>
		/// Gets the values with specified dimension.
		/// </summary>
		/// <param name="dim">The dim.</param>
		/// <returns>
		/// The values with specified dimension.
		/// </returns>
		public override double[] GetValues(int dim)
		{
			// The fit is recomputed on every call from the source X (dim 1) and Y (dim 0) data, so
			// the arguments are given as X first, then Y.
			_trend.Calculate(base.GetValues(1), base.GetValues(0));

			if (dim == 0)
			{
				// Dim 0 returns the fitted Y values and dim 1 the sample X positions; any other
				// dimension returns null.
				return _trend.YVals;
			}
			else if (dim == 1)
			{
				return _trend.XVals;
			}

			return null;
		}

		/// <summary>
		/// Get type of the chart.
		/// </summary>
		/// <returns>The chart type.</returns>
		protected override ChartType? GetChartType()
		{
			// A trend line is always drawn as a line, whatever ChartType is set to.
			return C1.Chart.ChartType.Line;
		}

		bool IDataLabelProvider.IsDataLabel(DataPoint dp)
		{
			var vals = base.GetValues(1);
			// A data label is shown only at points whose X value appears exactly in the source X
			// data.
			return  vals != null && vals.Contains(dp.DataX);
		}
	}
}
