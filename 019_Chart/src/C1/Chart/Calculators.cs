using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace C1.Chart
{
	/// <summary>
	/// Bins values into a histogram: XVals are the left edges of the bins, YVals the counts and
	/// CumulativeValues the running counts.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class HistogramCalculator
	{
		private double _binWidth = double.NaN;
		private double _actualBinWidth = double.NaN;

		/// <summary>
		/// Gets or sets whether the cumulative counts are shown.
		/// </summary>
		public bool CumulativeMode { get; set; }

		/// <summary>
		/// Gets or sets the width of a bin; NaN chooses one. After a calculation with an automatic
		/// width, gets the width used.
		/// </summary>
		public double BinWidth
		{
			get { return DataUtils.IsValid(_binWidth) && _binWidth > 0 ? _binWidth : _actualBinWidth; }
			set { _binWidth = value; }
		}

		/// <summary>Gets the left edges of the bins (or the range indices).</summary>
		public double[] XVals { get; private set; }

		/// <summary>Gets the counts of the bins.</summary>
		public double[] YVals { get; private set; }

		/// <summary>Gets the running counts of the bins.</summary>
		public double[] CumulativeValues { get; private set; }

		/// <summary>
		/// Bins the values of xData (yData when xData is null). With ranges the values are counted
		/// in each range and the bins are at the range indices.
		/// </summary>
		public void Calculate(double[] xData, double[] yData, ChartType? chartType, IList<IRange> ranges)
		{
			var data = (xData ?? yData ?? new double[0]).Where(v => DataUtils.IsValid(v)).ToArray();
			XVals = YVals = CumulativeValues = null;

			if (ranges != null)
			{
				int n = ranges.Count;
				var xs = new double[n];
				var ys = new double[n];
				for (int i = 0; i < n; i++)
				{
					xs[i] = i;
					ys[i] = data.Count(v => v >= ranges[i].Min && v < ranges[i].Max);
				}
				_actualBinWidth = 1;
				SetResult(xs, ys);
				return;
			}

			if (data.Length == 0)
			{
				SetResult(new double[0], new double[0]);
				return;
			}

			double min = data.Min();
			double max = data.Max();
			double width = DataUtils.IsValid(_binWidth) && _binWidth > 0 ? _binWidth : AutoWidth(min, max, data.Length);
			_actualBinWidth = width;

			double start = Math.Floor(min / width) * width;
			int count = Math.Max(1, (int)Math.Floor((max - start) / width) + 1);
			// Very small widths against a wide range are capped to keep the bin count sane.
			if (count > 10000)
			{
				count = 10000;
				width = (max - start) / (count - 1);
				_actualBinWidth = width;
			}
			var x = new double[count];
			var y = new double[count];
			for (int i = 0; i < count; i++)
				x[i] = start + i * width;
			foreach (var v in data)
			{
				int i = (int)Math.Floor((v - start) / width);
				if (i < 0) i = 0;
				if (i >= count) i = count - 1;
				y[i]++;
			}
			SetResult(x, y);
		}

		private void SetResult(double[] x, double[] y)
		{
			XVals = x;
			YVals = y;
			var cum = new double[y.Length];
			double sum = 0;
			for (int i = 0; i < y.Length; i++)
			{
				sum += y[i];
				cum[i] = sum;
			}
			CumulativeValues = cum;
		}

		/// <summary>
		/// Chooses a round width that gives about the square root of the count of bins.
		/// </summary>
		private static double AutoWidth(double min, double max, int n)
		{
			double range = max - min;
			if (!(range > 0))
				return 1;
			int bins = Math.Max(1, Math.Min(50, (int)Math.Ceiling(Math.Sqrt(n))));
			double raw = range / bins;
			double mag = Math.Pow(10, Math.Floor(Math.Log10(raw)));
			double f = raw / mag;
			double nice = f <= 1 ? 1 : f <= 2 ? 2 : f <= 2.5 ? 2.5 : f <= 5 ? 5 : 10;
			return nice * mag;
		}
	}

	/// <summary>
	/// Fits a trend line to data and samples it.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class TrendLineCalculator
	{
		/// <summary>Gets or sets the kind of fit.</summary>
		public FitType FitType { get; set; } = FitType.Linear;

		/// <summary>Gets or sets the order of polynomial and Fourier fits.</summary>
		public int Order { get; set; } = 2;

		/// <summary>Gets or sets the number of sampled points.</summary>
		public int SampleCount { get; set; } = 100;

		/// <summary>Gets or sets the start of the sampled range; NaN for the smallest X.</summary>
		public double MinX { get; set; } = double.NaN;

		/// <summary>Gets or sets the end of the sampled range; NaN for the largest X.</summary>
		public double MaxX { get; set; } = double.NaN;

		/// <summary>Gets the coefficients of the last fit.</summary>
		public double[] Coeffs { get; private set; }

		/// <summary>Gets the sampled X values.</summary>
		public double[] XVals { get; private set; }

		/// <summary>Gets the sampled Y values.</summary>
		public double[] YVals { get; private set; }

		/// <summary>
		/// Fits the points (x null means the point indices) and samples the fit.
		/// </summary>
		public void Calculate(double[] x, double[] y)
		{
			Coeffs = null;
			XVals = YVals = null;
			if (y == null)
				return;

			var xs = new List<double>();
			var ys = new List<double>();
			for (int i = 0; i < y.Length; i++)
			{
				double xi = x != null ? (i < x.Length ? x[i] : double.NaN) : i;
				if (DataUtils.IsValid(xi, y[i]))
				{
					xs.Add(xi);
					ys.Add(y[i]);
				}
			}
			if (xs.Count == 0)
				return;

			double xmin = xs.Min(), xmax = xs.Max();
			double ymin = ys.Min(), ymax = ys.Max();

			switch (FitType)
			{
				case FitType.MinX:
				case FitType.MaxX:
				case FitType.AverageX:
					{
						double v = FitType == FitType.MinX ? xmin : FitType == FitType.MaxX ? xmax : xs.Average();
						Coeffs = new[] { v };
						XVals = new[] { v, v };
						YVals = new[] { ymin, ymax };
						return;
					}
				case FitType.MinY:
				case FitType.MaxY:
				case FitType.AverageY:
					{
						double v = FitType == FitType.MinY ? ymin : FitType == FitType.MaxY ? ymax : ys.Average();
						Coeffs = new[] { v };
						XVals = new[] { Start(xmin), End(xmax) };
						YVals = new[] { v, v };
						return;
					}
			}

			Func<double, double> f = Fit(xs, ys, xmin, xmax);
			if (f == null)
				return;

			double from = Start(xmin), to = End(xmax);
			int n = Math.Max(2, SampleCount);
			var sx = new double[n];
			var sy = new double[n];
			for (int i = 0; i < n; i++)
			{
				sx[i] = from + (to - from) * i / (n - 1);
				sy[i] = f(sx[i]);
			}
			XVals = sx;
			YVals = sy;
		}

		private double Start(double xmin)
		{
			return DataUtils.IsValid(MinX) ? MinX : xmin;
		}

		private double End(double xmax)
		{
			return DataUtils.IsValid(MaxX) ? MaxX : xmax;
		}

		private Func<double, double> Fit(List<double> xs, List<double> ys, double xmin, double xmax)
		{
			switch (FitType)
			{
				case FitType.Polynom:
					{
						int order = Math.Max(1, Math.Min(Order, xs.Count - 1));
						var c = LeastSquares(xs, ys, order + 1, (x, k) => Math.Pow(x, k));
						if (c == null) return null;
						Coeffs = c;
						return x => { double s = 0; for (int k = c.Length - 1; k >= 0; k--) s = s * x + c[k]; return s; };
					}
				case FitType.Exponent:
					{
						// y = a * exp(b * x), fitted as ln y = ln a + b x on the positive points.
						var px = new List<double>(); var py = new List<double>();
						for (int i = 0; i < xs.Count; i++) if (ys[i] > 0) { px.Add(xs[i]); py.Add(Math.Log(ys[i])); }
						var c = LeastSquares(px, py, 2, (x, k) => k == 0 ? 1 : x);
						if (c == null) return null;
						double a = Math.Exp(c[0]), b = c[1];
						Coeffs = new[] { a, b };
						return x => a * Math.Exp(b * x);
					}
				case FitType.Logarithmic:
					{
						// y = a * ln x + b on the points with positive x.
						var px = new List<double>(); var py = new List<double>();
						for (int i = 0; i < xs.Count; i++) if (xs[i] > 0) { px.Add(Math.Log(xs[i])); py.Add(ys[i]); }
						var c = LeastSquares(px, py, 2, (x, k) => k == 0 ? 1 : x);
						if (c == null) return null;
						double a = c[1], b = c[0];
						Coeffs = new[] { a, b };
						return x => x > 0 ? a * Math.Log(x) + b : double.NaN;
					}
				case FitType.Power:
					{
						// y = a * x^b, fitted as ln y = ln a + b ln x on the positive points.
						var px = new List<double>(); var py = new List<double>();
						for (int i = 0; i < xs.Count; i++) if (xs[i] > 0 && ys[i] > 0) { px.Add(Math.Log(xs[i])); py.Add(Math.Log(ys[i])); }
						var c = LeastSquares(px, py, 2, (x, k) => k == 0 ? 1 : x);
						if (c == null) return null;
						double a = Math.Exp(c[0]), b = c[1];
						Coeffs = new[] { a, b };
						return x => x > 0 ? a * Math.Pow(x, b) : double.NaN;
					}
				case FitType.Fourier:
					{
						// y = c0 + sum of a_k cos(k w x) + b_k sin(k w x), w from the data range.
						int order = Math.Max(1, Order);
						double span = xmax - xmin;
						double w = span > 0 ? 2 * Math.PI / span : 1;
						int terms = 1 + 2 * order;
						var c = LeastSquares(xs, ys, terms, (x, k) =>
						{
							if (k == 0) return 1;
							int h = (k + 1) / 2;
							return k % 2 == 1 ? Math.Cos(h * w * x) : Math.Sin(h * w * x);
						});
						if (c == null) return null;
						Coeffs = c;
						return x =>
						{
							double s = c[0];
							for (int k = 1; k < c.Length; k++)
							{
								int h = (k + 1) / 2;
								s += c[k] * (k % 2 == 1 ? Math.Cos(h * w * x) : Math.Sin(h * w * x));
							}
							return s;
						};
					}
				default:
					{
						var c = LeastSquares(xs, ys, 2, (x, k) => k == 0 ? 1 : x);
						if (c == null) return null;
						Coeffs = new[] { c[1], c[0] };
						return x => c[0] + c[1] * x;
					}
			}
		}

		/// <summary>
		/// Solves the normal equations of a linear least-squares fit with the given basis; null
		/// when there are too few points or the system is singular.
		/// </summary>
		private static double[] LeastSquares(List<double> xs, List<double> ys, int m, Func<double, int, double> basis)
		{
			if (xs.Count < m)
				return null;
			var a = new double[m, m + 1];
			for (int i = 0; i < xs.Count; i++)
			{
				var phi = new double[m];
				for (int k = 0; k < m; k++)
					phi[k] = basis(xs[i], k);
				for (int r = 0; r < m; r++)
				{
					for (int c = 0; c < m; c++)
						a[r, c] += phi[r] * phi[c];
					a[r, m] += phi[r] * ys[i];
				}
			}
			// Gauss-Jordan elimination with partial pivoting.
			for (int col = 0; col < m; col++)
			{
				int piv = col;
				for (int r = col + 1; r < m; r++)
					if (Math.Abs(a[r, col]) > Math.Abs(a[piv, col])) piv = r;
				if (Math.Abs(a[piv, col]) < 1e-12)
					return null;
				if (piv != col)
					for (int c = 0; c <= m; c++) { var t = a[col, c]; a[col, c] = a[piv, c]; a[piv, c] = t; }
				for (int r = 0; r < m; r++)
				{
					if (r == col) continue;
					double fct = a[r, col] / a[col, col];
					for (int c = col; c <= m; c++)
						a[r, c] -= fct * a[col, c];
				}
			}
			var res = new double[m];
			for (int k = 0; k < m; k++)
				res[k] = a[k, m] / a[k, k];
			return res;
		}
	}

	/// <summary>
	/// The values of a waterfall series: the running levels of its bars, with the start, the
	/// intermediate totals and the total added.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class WaterfallHelper
	{
		private readonly IWaterfall _series;
		private double[] _levels;
		private readonly List<int> _intermediate = new List<int>();

		/// <summary>
		/// Initializes the helper of a waterfall series.
		/// </summary>
		public WaterfallHelper(IWaterfall series)
		{
			_series = series;
		}

		/// <summary>
		/// Gets the values of a dimension from the bound values: the bar levels for 0, none for 1
		/// (the bars stand at their indices), the bound values otherwise.
		/// </summary>
		public double[] GetValues(double[] values, int dim)
		{
			if (dim == 0)
			{
				Build(values);
				return _levels;
			}
			if (dim == 1)
				return null;
			return values;
		}

		/// <summary>
		/// Gets the levels of the bars as last computed.
		/// </summary>
		public double[] GetYValues()
		{
			// The levels are built when the series reads its values.
			if (_levels == null)
				_series.GetValues(0);
			return _levels ?? new double[0];
		}

		/// <summary>
		/// Gets whether the bar at the index is an intermediate total.
		/// </summary>
		public bool IsIntermediateTotal(int index)
		{
			return _intermediate.Contains(index);
		}

		/// <summary>
		/// Adds the categories of the start, intermediate total and total bars to the categories
		/// of the data.
		/// </summary>
		public void UpdateXItems(List<object> labels)
		{
			if (labels == null)
				return;
			int n = labels.Count;
			var positions = IntermediatePositions(n);
			var res = new List<object>();
			if (_series.Start != null)
				res.Add(_series.StartLabel);
			int k = 0;
			for (int i = 0; i <= n; i++)
			{
				while (k < positions.Count && positions[k] == i)
				{
					res.Add(IntermediateLabel(k));
					k++;
				}
				if (i < n)
					res.Add(labels[i]);
			}
			if (_series.ShowTotal)
				res.Add(_series.TotalLabel);
			labels.Clear();
			labels.AddRange(res);
		}

		/// <summary>
		/// Gets the number of legend entries: one for each kind of bar with a style of its own,
		/// or one for the series.
		/// </summary>
		public int GetLegendItemsCount()
		{
			return Math.Max(1, LegendKinds().Count);
		}

		/// <summary>
		/// Gets the name of a legend entry.
		/// </summary>
		public string GetLegendItemName(int index)
		{
			var kinds = LegendKinds();
			if (kinds.Count == 0)
				return _series.Name;
			if (index < 0 || index >= kinds.Count)
				return null;
			switch (kinds[index])
			{
				case "Start": return _series.StartLabel;
				case "Total": return _series.TotalLabel;
				case "IntermediateTotal": return IntermediateLabel(0);
				case "Rising": return "Increase";
				case "Falling": return "Decrease";
			}
			return null;
		}

		/// <summary>
		/// Gets the style of a legend entry.
		/// </summary>
		public _Style GetLegendStyles(int index)
		{
			var kinds = LegendKinds();
			if (kinds.Count == 0 || index < 0 || index >= kinds.Count)
				return null;
			return _series.GetStyle(kinds[index]);
		}

		private List<string> LegendKinds()
		{
			var kinds = new List<string>();
			if (_series.Start != null)
				kinds.Add("Start");
			kinds.Add("Rising");
			kinds.Add("Falling");
			if (_series.ShowIntermediateTotal && _series.IntermediateTotalPositions != null && _series.IntermediateTotalPositions.Count > 0)
				kinds.Add("IntermediateTotal");
			if (_series.ShowTotal)
				kinds.Add("Total");
			return kinds.Where(k => _series.GetStyle(k) != null).ToList();
		}

		private string IntermediateLabel(int k)
		{
			var labels = _series.IntermediateTotalLabels as IList<string>;
			if (labels != null && k < labels.Count && labels[k] != null)
				return labels[k];
			return "Subtotal";
		}

		private List<int> IntermediatePositions(int n)
		{
			var res = new List<int>();
			if (_series.ShowIntermediateTotal && _series.IntermediateTotalPositions != null)
			{
				foreach (var p in _series.IntermediateTotalPositions)
				{
					if (p >= 0 && p <= n)
						res.Add(p);
				}
				res.Sort();
			}
			return res;
		}

		/// <summary>
		/// Builds the bar levels. Without RelativeData each value is a change added to the running
		/// level; with it each value is the level relative to Start.
		/// </summary>
		private void Build(double[] values)
		{
			_intermediate.Clear();
			if (values == null)
			{
				_levels = null;
				return;
			}
			int n = values.Length;
			double start = _series.Start ?? 0;
			var positions = IntermediatePositions(n);
			var levels = new List<double>();
			double level = start;
			if (_series.Start != null)
				levels.Add(start);
			int k = 0;
			for (int i = 0; i <= n; i++)
			{
				while (k < positions.Count && positions[k] == i)
				{
					_intermediate.Add(levels.Count);
					levels.Add(level);
					k++;
				}
				if (i == n)
					break;
				double v = values[i];
				if (DataUtils.IsValid(v))
					level = _series.RelativeData ? start + v : level + v;
				levels.Add(DataUtils.IsValid(v) ? level : double.NaN);
			}
			if (_series.ShowTotal)
				levels.Add(level);
			_levels = levels.ToArray();
		}
	}
}
