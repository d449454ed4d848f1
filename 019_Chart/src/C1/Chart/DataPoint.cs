using System;
using System.ComponentModel;

namespace C1.Chart
{
	/// <summary>
	/// Represents a point in data serie
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class DataPoint
	{
		private int _seriesIndex;
		private int _pointIndex;
		private double _dataX;
		private double _dataY;

		/// <summary>
		/// Creates a new instance of the <see cref="DataPoint"/> class.
		/// </summary>
		/// <param name="seriesIndex">The series index.</param>
		/// <param name="pointIndex">The point index</param>
		/// <param name="dataX">X data value</param>
		/// <param name="dataY">Y data value</param>
		public DataPoint(int seriesIndex, int pointIndex, double dataX = double.NaN, double dataY = double.NaN)
		{
			_seriesIndex = seriesIndex;
			_pointIndex = pointIndex;
			_dataX = dataX;
			_dataY = dataY;
		}

		/// <summary>
		/// Index of the series
		/// </summary>
		public int SeriesIndex
		{
			get { return _seriesIndex; }
		}

		/// <summary>
		/// Index of the data point in the series
		/// </summary>
		public int PointIndex
		{
			get { return _pointIndex; }
		}

		/// <summary>
		/// Raw X data value
		/// </summary>
		public double DataX
		{
			get { return _dataX; }
		}

		/// <summary>
		/// Raw Y data value
		/// </summary>
		public double DataY
		{
			get { return _dataY; }
		}
	}
}
