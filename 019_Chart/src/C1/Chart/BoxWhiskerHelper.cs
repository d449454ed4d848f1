/*
 * Groups (category, value) pairs by category into box statistics and serves them to the chart. The
 * constructor does all the work: it stores the series and the source pairs, then builds one
 * BoxData per distinct category, using the series' quartile and outlier settings. Later calls only
 * read that list; nothing rebuilds it. GetItem turns a flat item index into a box by dividing by
 * nine.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;

namespace C1.Chart
{
	/// <summary>
    /// BoxWhisker helper implementation
	/// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class BoxWhiskerHelper
    {
		IBoxWhisker _boxWhisker;
		List<Tuple<object, double>> _tupleList;
		List<BoxData> _items = new List<BoxData>();

		/// <summary>
        /// Initializes a new instance of the BoxWhiskerHelper class.
		/// </summary>
        public BoxWhiskerHelper(IBoxWhisker boxWhisker, List<Tuple<object, double>> sourceData)
		{
			_boxWhisker = boxWhisker;
			_tupleList = sourceData;
			StartRendering();

		}

        /// <summary>
		/// Groups the source data by category into box data.
		/// </summary>
		void StartRendering()
		{
			if (_tupleList == null)
				return;

			// Categories appear in the order of their first occurrence in the source, because
			// GroupBy keeps that order; a null source list leaves the box list empty.
			var tr = _tupleList.GroupBy(i => i.Item1).Select(g => new { Categroy = g.Key, Values = g.Select(i => i.Item2).ToList() });
			foreach (var item in tr)
				_items.Add(new BoxData(item.Categroy, item.Values, _boxWhisker.QuartileCalculation, _boxWhisker.ShowOutliers));
		}

		public List<BoxData> GetBoxData()
		{
			return _items;
		}

		public List<object> UpdateXItems(List<object> items)
		{
			if (items != null && items.Count > 0)
				return items.Select(i => i).GroupBy(i => i).Select(g => g.Key).ToList();
			return items;
		}

		public int GetXItemCount()
		{
			return _items.Count;
		}

		public object GetItem(int i)
		{
			// Example: index 20 gives 20 / 9 = 2, the third box; any index past the last box gives
			// null.
			int columnIndex = i / (7 + 2); //each column has 7+2 items.
			if (columnIndex >= 0 && columnIndex < _items.Count)
				return _items[columnIndex];
			return null;
		}

		public double[] GetValues()
		{
			return _items.SelectMany(i => i.Values).ToArray();
		}
    }
}
