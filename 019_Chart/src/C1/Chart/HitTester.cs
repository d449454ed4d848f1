using System.Collections.Generic;
using System.ComponentModel;

namespace C1.Chart
{
	/// <summary>
	/// Represents the result of a hit test.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class HitResult
	{
		/// <summary>
		/// The hit area.
		/// </summary>
		public IHitArea Area { get; set; }
		/// <summary>
		/// The Distance.
		/// </summary>
		public double Distance { get; set; }
	}

	/// <summary>
	/// Perform hit testing on chart.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class HitTester
	{
		private IChart _owner;
		private Dictionary<int, List<IHitArea>> _areas = new Dictionary<int, List<IHitArea>>();

		/// <summary>
		/// Creates a new instance of the <see cref="HitTester"/> class.
		/// </summary>
		/// <param name="chart">The chart.</param>
		public HitTester(IChart chart)
		{
			_owner = chart;
		}

		/// <summary>
		/// Adds an area to the list of hit test areas.
		/// </summary>
		/// <param name="area">The hit area.</param>
		/// <param name="seriesIndex">The index of the series the area belongs to.</param>
		public void Add(IHitArea area, int seriesIndex)
		{
			List<IHitArea> list;
			if (!_areas.TryGetValue(seriesIndex, out list))
			{
				_areas[seriesIndex] = list = new List<IHitArea>();
			}

			if (area.Tag == null)
			{
				// An area without a tag gets a point index of -1, which marks it as series-level
				// with no specific data point.
				area.Tag = new DataPoint(seriesIndex, -1);
			}

			list.Add(area);
		}
		/// <summary>
		/// Clear the hittest areas.
		/// </summary>
		public void Clear()
		{
			_areas.Clear();
		}

		/// <summary>
		/// Performs a hit test penetrate all series and submit the results.
		/// </summary>
		/// <param name="pt">The point in chart coordinates.</param>
		/// <param name="testLines">true if test line series.</param>
		public HitResult HitTest(_Point pt, bool testLines = false)
		{
			IHitArea closestArea = null;
			double closestDist = double.MaxValue;

			// Series and areas are walked backwards so that ones added later, drawn on top, win
			// ties, because only a strictly smaller distance replaces the current best.
			for (int s = _owner.Series.Count - 1; s >= 0; --s)
			{
				List<IHitArea> list;
				if (_areas.TryGetValue(s, out list))
				{
					for (int j = list.Count - 1; j >= 0; --j)
					{
						var area = list[j];
						// Line paths are skipped unless asked for, so a marker or bar is preferred
						// over the connecting line.
						if (area is LinesArea && !testLines)
						{
							continue;
						}
						var d = area.Distance(pt);
						if (d < closestDist)
						{
							closestDist = d;
							closestArea = area;
							// A distance of 0 means the point is inside; the search stops at once
							// here and at the outer loop.
							if (closestDist == 0)
							{
								break;
							}
						}
					}
					

					if (closestDist == 0)
					{
						break;
					}
				}
			}

			if (closestArea != null)
			{
				var hit = new HitResult()
				{
					Area = closestArea,
					Distance = closestDist
				};
				return hit;
			}
			return null;
		}

		/// <summary>
		/// Performs a hit test on specific series and submits a hit result.
		/// </summary>
		/// <param name="pt">The point in chart coordinates.</param>
		/// <param name="seriesIndex">The series to test against.</param>
		/// <param name="testLines">true if test line series.</param>
		public HitResult HitTestSeries(_Point pt, int seriesIndex, bool testLines = false)
		{
			IHitArea closestArea = null;
			double closestDist = double.MaxValue;
			List<IHitArea> list;
			if (_areas.TryGetValue(seriesIndex, out list))
			{
				for (int j = list.Count - 1; j >= 0; --j)
				{
					var area = list[j];
					if (area is LinesArea && !testLines)
						continue;
					var d = area.Distance(pt);
					if (d < closestDist)
					{
						closestDist = d;
						closestArea = area;
						if (closestDist == 0)
						{
							break;
						}
					}
				}
			}

			if (closestArea != null)
			{
				return new HitResult() { Area = closestArea, Distance = closestDist };
			}
			return null;
		}

		/// <summary>
		/// Get HitTestAreas
		/// </summary>
		/// <param name="i">The series index.</param>
		/// <returns>The hit areas of the series, or null if there are none.</returns>
		public List<IHitArea> GetArea(int i)
		{
			// Returns null rather than an empty list when the series has no areas.
			if(_areas == null || !_areas.ContainsKey(i))
			{
				return null;
			}
			return _areas[i];
		}
	}
}
