/*
 * Summarizes one category's numbers for a box-and-whisker plot. The constructor drops invalid
 * values, sorts the rest, and derives quartiles by one of two interpolation rules chosen by the
 * QuartileCalculation argument. Values outside 1.5 interquartile ranges beyond the quartiles go to
 * OutlierPoints and the rest to InnerPoints, whose ends become Min and Max. Values packs the
 * results into a fixed nine-slot array.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace C1.Chart
{
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public class BoxData
	{
		public double Min { get; set; }

		public double Max { get; set; }

		public double Mean { get; set; }

		public double FirstQuartile { get; set; }

		public double ThirdQuartile { get; set; }

		public double Median { get; set; }

		public List<double> InnerPoints { get; set; }

		public List<double> OutlierPoints { get; set; }

		public object Categroy { get; set; }

		public List<double> Data { get; set; }

		public double ValMin { get; set; }

		public double ValMax { get; set; }

		public BoxData(object category, List<double> data, QuartileCalculation calculation, bool showOutliers)
		{
			Categroy = category;
			_quartileCalculation = calculation;
			InnerPoints = new List<double>();
			OutlierPoints = new List<double>();

			Data = data.Where(i => DataUtils.IsValid(i)).ToList();
			// Sorting is required because both quantile methods and the First/Last extremes read
			// positions in ascending order.
			Data.Sort();
			if (Data.Count > 0)
			{
				ValMin = Data.First();
				ValMax = Data.Last();
			}
			else
				ValMin = ValMax = double.NaN;

			if (calculation == QuartileCalculation.ExclusiveMedian)
			{
				FirstQuartile = QuantileMIT3(Data, 0.25);
				Median = QuantileMIT3(Data, 0.5);
				ThirdQuartile = QuantileMIT3(Data, 0.75);
			}
			else
			{
				FirstQuartile = Quantile(Data, 0.25);
				Median = Quantile(Data, 0.5);
				ThirdQuartile = Quantile(Data, 0.75);
			}

			// Example: Q1=2 and Q3=6 give iqr 4 and fences at -4 and 12. When the quartiles are
			// NaN because there are too few points, every comparison is false, so all values land
			// in InnerPoints.
			double iqr = Math.Abs(FirstQuartile - ThirdQuartile);
			double left = FirstQuartile - 1.5 * iqr;
			double right = ThirdQuartile + 1.5 * iqr;

			foreach(double d in Data)
			{
				if (d < left || d > right)
					OutlierPoints.Add(d);
				else
					InnerPoints.Add(d);
			}
			Min = InnerPoints.FirstOrDefault();
			Max = InnerPoints.LastOrDefault();
			Mean = Data.Count > 0 ? Data.Average() : double.NaN;

		}

		double Quantile(IList<double> samples, double v)			//similar to Excel's method with type=7
		{
			int n = samples.Count;
			if (n < 2) return double.NaN;
			// Example: for n=5 and v=0.25, h=2 and h_fl=2, so the result is samples[1] plus zero
			// times the gap to samples[2].
			var h = ((n - 1) * v) + 1;
			int h_fl = (int)Math.Floor(h);
			var h_val = samples[h_fl - 1];
			var h_dec = h - h_fl;
			return h_val + (samples[h_fl] - h_val) * h_dec;
		}

		double QuantileMIT3(IList<double> samples, double v)			//according to MIT3 method
		{
			int n = samples.Count;

			if (n < 3) return double.NaN;
			// When n+1 is divisible by 4, every quartile rank is whole. For n=7 this picks
			// samples[1], samples[3] and samples[5].
			if ((n + 1) % 4 == 0)
			{
				return samples[(int)(((n + 1) * v)) - 1];
			}
			// Otherwise the result is interpolated. For n=5 and v=0.25, h=1.5, which gives the
			// point halfway between samples[0] and samples[1].
			var h = (n + 1) * v;
			int h_fl = (int)Math.Floor(h);
			var h_val = samples[h_fl - 1];
			var h_dec = h - h_fl;
			return h_val + (samples[h_fl] - h_val) * h_dec;
		}

		public bool IsValid()
		{
			return DataUtils.IsValid(Min) && DataUtils.IsValid(Max) && DataUtils.IsValid(FirstQuartile) && DataUtils.IsValid(ThirdQuartile) && DataUtils.IsValid(Median) && DataUtils.IsValid(Mean);
		}

		/// <summary>
		/// Must equal the length of the Values array.
		/// </summary>
		public const int ValueCount = 9;

		public double[] Values
		{
			get
			{
				return new[] { double.NaN, Min, Max, FirstQuartile, ThirdQuartile, Mean, Median, ValMin, ValMax };
			}
		}

		QuartileCalculation  _quartileCalculation;
	}
}
