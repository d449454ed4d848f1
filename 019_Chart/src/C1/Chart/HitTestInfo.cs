using System.ComponentModel;
namespace C1.Chart
{
	/// <summary>
	/// A structure representing the result of a hit test.
	/// </summary>
	public class HitTestInfo
	{
		private IChartBase _model;
		private _Point _pt;
		private ISeries _series;
		private int _pointIndex = -1;
		private double _distance = double.NaN;
		private ChartElement _chartElement = ChartElement.None;

		private object _item;
		private object _lbl;
		private object _dx, _dy;
		private string _fmtDy;
		private DataPoint _dp;
		private int _groupIndex;

		internal HitTestInfo(IChartBase model, _Point pt, ChartElement chartElement = ChartElement.None)
		{
			_model = model;
			_pt = pt;
			_chartElement = chartElement;
			_pointIndex = -1;
			_distance = double.NaN;
		}

		/// <summary>
		/// The hit-tested chart.
		/// </summary>
		internal IChartBase Chart
		{
			get { return _model; }
		}

		/// <summary>
		/// Mouse position in control pixel coordinates where hit-test occured.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public _Point Point
		{
			get { return _pt; }
		}

		/// <summary>
		/// Series object corresponding to the data point where the hit-test succeeded,
		/// or null if hit test was performed on series bar, area, or pie slice.
		/// </summary>
		public ISeries Series
		{
			get { return _series; }
		}

		/// <summary>
		/// Index of the hit-tested data point, or -1 if
		/// distance between hit point and data point is greater
		/// than HitTester.MaxDistance, or if hit test was 
		/// performed on series bar, area, or pie slice.
		/// </summary>
		public int PointIndex
		{
			get { return _pointIndex; }
		}

		/// <summary>
		/// The part of the chart where the hit-test succeeded.
		/// </summary>
		public ChartElement ChartElement
		{
			get { return _chartElement; }
			internal set { _chartElement = value; }
		}

		/// <summary>
		/// The distance between hit point and data point in pixels,
		/// or <see cref="double.NaN"/> if 
		/// hit test was performed on series bar, area, or pie slice.
		/// </summary>
		public double Distance
		{
			get { return _distance; }
			internal set { _distance = value; }
		}

		/// <summary>
		/// Data item corresponding to the data point where the hit-test succeeded,
		/// or null if <see cref="HitTestInfo.PointIndex"/> is <c>-1</c> or 
		/// if hit test was performed on series bar, area, or pie slice.
		/// </summary>
		public object Item
		{
			get
			{
				// The item is looked up only once, while the point index is valid; a null result
				// is looked up again on the next read.
				if (_item == null && PointIndex >= 0)
				{
					if (Series != null)
						_item = Series.GetItem(PointIndex);
					else if (_model is IPieChart)
						_item = ((IPieChart)_model).GetItem(PointIndex);
				}
				return _item;
			}
			internal set
			{
				_item = value;
			}
		}

		/// <summary>
		/// X value corresponding to the data point where the hit-test succeeded,
		/// or null if <see cref="HitTestInfo.PointIndex"/> is <c>-1</c> or 
		/// if hit test was performed on series bar, area, or pie slice.
		/// </summary>
		public object X
		{
			get
			{
				if (_lbl == null)
					_lbl = GetDataValue(1, false);
				return _lbl;
			}
		}

		/// <summary>
		/// Y value corresponding to the data point where the hit-test succeeded,
		/// or null if <see cref="HitTestInfo.PointIndex"/> is <c>-1</c> or 
		/// if hit test was performed on series bar, area, or pie slice.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public object Y
		{
			get
			{
				if (_dx == null)
					_dx = GetDataValue(0, false);
				return _dx;
			}
			[EditorBrowsable(EditorBrowsableState.Never)]
			set
			{
				_dx = value;
			}
		}

		/// <summary>
		/// Substitutes <see cref="Keywords"/> in a string with their corresponding values
		/// from this hit-test information.
		/// </summary>
		/// <param name="s">
		/// String that contains the format items with <see cref="Keywords"/>.</param>
		/// <returns>
		/// A copy of string in which the keywords have been replaced by the appropriate values.
		/// </returns>
		public string Format(string s)
		{
			var kw = new Keywords(this);
			return kw.Replace(s);
		}

		/// <summary>
		/// The axis of the hit-test information.
		/// </summary>
		public IAxis Axis
		{
			get;
			internal set;
		}

		internal object XLabel
		{
			get
			{
				if (_fmtDy == null)
				{
					// XLabel caches the formatted value of data index 1 as a string; a null result
					// is recomputed on each read.
					var lbl = GetDataValue(1, true);
					if (lbl != null)
						_fmtDy = lbl.ToString();
				}
				return _fmtDy;
			}
		}

		/// <summary>
		/// Formatted Y value corresponding to the data point where the hit-test succeeded,
		/// or null if <see cref="HitTestInfo.PointIndex"/> is <c>-1</c> or 
		/// if hit test was performed on series bar, area, or pie slice.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public object YLabel
		{
			get
			{
				if (_dy == null)
				{
					var lbl = GetDataValue(0, true);
					if (lbl != null)
						_dy = lbl.ToString();
				}
				return _dy;
			}
			set
			{
				// A value that is not a string is stored as null, so the next read formats the
				// value again.
				_dy = value as string;
			}
		}

		/// <summary>
		/// An internal object that may be used to implement 
		/// extended features lookup pieces of chart data.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public DataPoint DataPoint
		{
			get { return _dp; }
		}

		internal void SetSeriesPoint(ISeries series, int index = -1)
		{
			_series = series;

			IMultiPieChart mpie = RenderUtils.AsMultiPie(_model);
			// With more than one pie group, the flat index runs across the groups in turn. With 5
			// values per group, index 12 becomes group 2, point 2.
			if (mpie != null && mpie.NGroups > 1)
			{
				// The width of group 0 is used for every group, so this split assumes all groups
				// hold the same number of values.
				double[] values = mpie.GetValues(0);
				if (values != null)
				{
					int nPoints = values.Length;
					if (nPoints > 0)
					{
						GroupIndex = index / nPoints;
						index %= nPoints;
					}
				}
			}
			_pointIndex = index;
		}

		internal void SetDataPoint(DataPoint dp)
		{
			_dp = dp;
			if (dp != null)
			{
				IChart chart = _model as IChart;

				// The series is replaced only when the data point's series index falls inside the
				// chart's series list; otherwise the previous series stays.
				_pointIndex = dp.PointIndex;

				if (chart != null)
				{
					int i = dp.SeriesIndex;
					if (i >= 0 && i < chart.Series.Count)
						_series = chart.Series[i];
				}
			}
		}

		private object GetDataValue(int dataIndex, bool fmt)
		{
			IPieChart pie = _model as IPieChart;
			if (pie != null)
			{
				IMultiPieChart mpie = RenderUtils.AsMultiPie(_model);
				if (mpie != null)
				{
					object ret = null;
					// Multi-pie values come from the current group, so GroupIndex must be set
					// before any value is read.
					double[] values = mpie.GetValues(GroupIndex);
					if (values != null && PointIndex >= 0 && PointIndex < values.Length)
						ret = values[PointIndex];
					return ret;
				}

				double[] values1 = pie.GetValues();
				if (values1 != null && PointIndex >= 0 && PointIndex < values1.Length)
					return values1[PointIndex];

				return null;
			}

			IChart chart = _model as IChart;
			object dx = null;
			double? vx = null;

			if (chart != null)
			{
				int index = PointIndex;
				bool rotated = chart.IsRotated();

				if (Series != null && index >= 0)
				{
					double[] values = Series.GetValues(dataIndex);
					DataType dataType = Series.GetDataType(dataIndex);

					if (values != null && PointIndex < values.Length)
					{
						vx = values[PointIndex];
						// Unformatted dates are returned as DateTime. Formatted dates keep the raw
						// number so that the axis can format it.
						if (dataType == DataType.Date && !fmt)
							dx = DataUtils.FromOADate(vx.Value);
						else if (Series is IBoxWhisker && double.IsNaN(vx.Value))
							vx = null;
						else
							dx = vx;
					}
					else if (dataIndex == 1)
					{
						var labels = chart.GetXItems();
						int idx = (Series is IBoxWhisker) ? PointIndex / BoxData.ValueCount : PointIndex;
						if (labels != null && idx < labels.Count)
							dx = labels[idx];
					}
				}

				if (vx.HasValue && fmt)
				{
					// On a rotated chart the axes swap, so Y values are formatted by AxisX and X
					// values by AxisY.
					if (rotated)
					{
						if (dataIndex == 0)
							dx = chart.AxisX.FormatValue(vx.Value);
						else if (dataIndex == 1)
							dx = chart.AxisY.FormatValue(vx.Value);
					}
					else
					{
						if (dataIndex == 0)
							dx = chart.AxisY.FormatValue(vx.Value);
						else if (dataIndex == 1)
							dx = chart.AxisX.FormatValue(vx.Value);
					}
				}
			}

			return dx;
		}

		/// <summary>
		/// Index of the group, where the point is located
		/// </summary>
		public int GroupIndex
		{
			get { return _groupIndex; }
			internal set { _groupIndex = value; }
		}
	}
}
