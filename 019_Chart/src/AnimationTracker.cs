using System;
using System.Collections.Generic;
using System.Linq;
using C1.Chart;


/// <summary>
/// Class that stores information about the series state.
/// </summary>
internal class AnimationSeriesState
{
	/// <summary>
	/// Taken from GetValues(0). When null, update values grow from the axis minimum.
	/// </summary>
	public double[] Values { get; set; }
	/// <summary>
	/// Null when the data source is empty or not enumerable.
	/// </summary>
	public List<object> DataItems { get; set; }
	public SeriesVisibility Visibility { get; set; }
}

/// <summary>
/// Holds each series' state as of the last StopAnimation, used to find changed and inserted points.
/// </summary>
internal class AnimationTracker
{
	#region Constructor

	private ChartType _chartType;
	private Stacking _stacking;
	private bool _isUpdatable = false;

	#endregion

	#region Methods
	/// <summary>
	/// Stores the state.
	/// </summary>
	/// <param name="chart">The chart.</param>
	public void BeginTracking(IChart chart)
	{
		if (_statesByAnimationStart.Count > 0)
		{
			// A change of chart type or stacking discards all snapshots, so the next animation is
			// a load.
			if (_chartType != chart.ChartType || _stacking != chart.Stacking)
			{
				_statesByAnimationStart.Clear();
			}
		}

		_chartType = chart.ChartType;
		_stacking = chart.Stacking;
		_isUpdatable = false;

		for (int i = 0; i < chart.Series.Count; i++)
		{
			if (IsTracked(chart.Series[i]))
			{
				_isUpdatable = true;
				break;
			}
		}
	}

	/// <summary>
	/// Stores the states of all series.
	/// </summary>
	/// <param name="chart">The chart.</param>
	public void CaptureAll(IChart chart)
	{
		// Cleared first so that series removed since the last capture drop out.
		_statesByAnimationStart.Clear();
		foreach (var serie in chart.Series)
		{
			this.CaptureSeries(serie);
		}
	}

	/// <summary>
	/// Stores the series state.
	/// </summary>
	/// <param name="serie">The series to store.</param>
	public void CaptureSeries(ISeries serie)
	{
		this._statesByAnimationStart[serie] = new AnimationSeriesState { Values = serie.GetValues(0), DataItems = this.getDataList(serie), Visibility = serie.Visibility };
	}

	/// <summary>
	/// Gets a value that indicates whether the specified series has a stored state.
	/// </summary>
	/// <param name="serie">The series.</param>
	/// <returns><c>true</c> if state is stored; otherwise, <c>false</c>.</returns>
	public bool IsTracked(ISeries serie)
	{
		return this._statesByAnimationStart.ContainsKey(serie);
	}

	/// <summary>
	/// Gets the stored state for specified series.
	/// </summary>
	/// <param name="serie">The series.</param>
	/// <returns>The stored state.</returns>
	public AnimationSeriesState GetSnapshot(ISeries serie)
	{
		AnimationSeriesState state = null;
		this._statesByAnimationStart.TryGetValue(serie, out state);
		return state;
	}

	/// <summary>
	/// Gets the series.
	/// </summary>
	/// <returns>The series.</returns>
	public ISeries[] GetTrackedSeries()
	{
		return this._statesByAnimationStart.Keys.ToArray();
	}

	/// <summary>
	/// Gets the count of series stored.
	/// </summary>
	public int TrackedCount
	{
		get
		{
			return this._statesByAnimationStart.Count;
		}
	}

	/// <summary>
	/// Gets a value that indicates whether an update animation should be run.
	/// </summary>
	public bool HasTrackedSeries
	{
		get
		{
			return _isUpdatable;
		}
	}

	private List<object> getDataList(ISeries serie)
	{
		// The series' own data source is used before the chart's.
		object datasource = serie.DataSource != null ? serie.DataSource : ((IAnimatedChart)serie.Chart).DataSource;

		var list = new List<object>();
		var d = datasource as System.Collections.IEnumerable;
		if (d != null)
		{
			foreach (var o in d)
			{
				list.Add(o);
			}
		}
		if (list.Count <= 0)
		{
			return null;
		}

		return list;
	}

	/// <summary>
	/// Gets the affected index for specified series.
	/// </summary>
	/// <param name="serie">The serie.</param>
	/// <returns>Affected index.</returns>
	public int FindChangeIndex(ISeries serie)
	{
		// Returns the index of a single inserted item, the old count when items were only
		// appended, or -1. For example, old [a, b, c] and new [a, x, b, c] give 1, and a shorter
		// new list gives -1.
		int index = -1;
		AnimationSeriesState state = this.GetSnapshot(serie);
		if (state != null)
		{
			List<object> oldlist = state.DataItems;
			List<object> newlist = this.getDataList(serie);
			if (oldlist != null && newlist != null)
			{
				bool beyond = false;
				int i = 0;
				for (; i < oldlist.Count; i++)
				{
					if (index != -1)
					{
						if (i + 1 < newlist.Count && ItemsEqual(oldlist[i], newlist[i + 1]))
						{
							continue;
						}
						else
						{
							index = -1;
							beyond = true;
							break;
						}
					}
					else if (i >= newlist.Count)
					{
						beyond = true;
						break;
					}
					else if (!ItemsEqual(oldlist[i], newlist[i]))
					{
						index = i;
					}
				}

				if (index == -1 && !beyond)
				{
					index = i;
				}
			}
		}

		return index;
	}

	private bool ItemsEqual(object op1, object op2)
	{
		// Compares with the items' own Equals.
		return op1.Equals(op2);
	}
	#endregion

	#region Fields

	// Stores the series state before the animation starts for computes the differences between the chart state when animation starts and ends.
	private Dictionary<ISeries, AnimationSeriesState> _statesByAnimationStart = new Dictionary<ISeries, AnimationSeriesState>();

	#endregion
}
