/*
 * Scans the chart's series to collect the ranges that axis scaling needs: the x and y minimum and
 * maximum, the smallest positive values for log axes, and the smallest gap between adjacent x
 * values. It also records the data types of both axes and per-point stacked sums. Analyse does all
 * the work in one pass over the series and stores the results in fields that the getters return,
 * so the getters only mean something after Analyse has run. For grouped stacking of bar and column
 * charts, SetStackingGroups must be called first to map series positions to groups; otherwise all
 * stacked series share one set of sums. Histograms read their values through HistogramPlotter
 * instead of the series itself.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using C1.Chart.Plotters;
using System.ComponentModel;

namespace C1.Chart
{
    /// <summary>
    /// Aggregated information about chart data.
    /// Used mainly to compute axes scaling.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class DataInfo
    {
        /// <summary>
        /// Analyse resets the bounds to NaN, and NaN means no value has been seen yet, which is why
        /// every comparison below tests IsNaN first.
        /// </summary>
        double _minY;
        double _maxY;
        double _minX;
        double _maxX;
        /// <summary>
        /// Smallest strictly positive x and y, kept for logarithmic axes; they stay NaN if no
        /// positive value was found.
        /// </summary>
        double _minXp;
        double _minYp;
        /// <summary>
        /// Null until the first qualifying series supplies its data type.
        /// </summary>
        DataType? _dataTypeX;
        DataType? _dataTypeY;
        /// <summary>
        /// Sum of absolute y values per x key. Only the 100% stacking branch of Analyse replaces
        /// it, and getStackedAbsSum(double) reads it.
        /// </summary>
        Dictionary<double, double> _stackedSums = new Dictionary<double, double>();
        /// <summary>
        /// The same sums, keyed first by stacking group index, for bar or column series stacked in
        /// more than one group.
        /// </summary>
        Dictionary<int, Dictionary<double, double>> _stackedSumsByGroup = new Dictionary<int,Dictionary<double,double>>();
        List<double> _xvals;
        /// <summary>
        /// Smallest gap found between consecutive x values; 0 also means not yet set, so the next
        /// gap replaces it.
        /// </summary>
        double _deltaX;
        /// <summary>
        /// Total count of index-0 values over every series in the list, hidden ones included.
        /// </summary>
        int _nPts;
        /// <summary>
        /// Maps a series position in the list to its StackingGroup value; null until
        /// SetStackingGroups runs.
        /// </summary>
        Dictionary<int, int> _stackingGroups;
        /// <summary>
        /// Number of stacking groups as counted by AnalyzeMinNGroups.
        /// </summary>
        int _groupCount;

        /// <summary>
        /// Analyse the chart data (compute min/max and other aggregates).
        /// </summary>
        /// <param name="seriesList">List of visible series in the chart.</param>
        /// <param name="isRotated">True if the chart is rotated (bar chart for WPF).</param>
        /// <param name="stacking">True if chart data should are stacked.</param>
        /// <param name="xvals">List of double values for the x axis (for the most common case
        /// when x-values are numeric).</param>
        /// <param name="logx">True if x axis is logarithmic (should compute minimum value for logarithmic scaling).</param>
        /// <param name="logy">True id y axis is logarithmic (should compute minimum value for logarithmic scaling).</param>
        public void Analyse(IList<ISeries> seriesList, bool isRotated, Stacking stacking, List<double> xvals, bool logx, bool logy)
        {
            // Analyse asks for index 0 to get y values and index 1 to get x values. Only the first
            // series' chart type decides whether histogram plot areas are used instead.
            Func<ISeries, int, double[]> getSeriesVals = GetSeriesVals;
            if (seriesList.Count > 0 && seriesList[0].Chart.ChartType == ChartType.Histogram)
            {
                getSeriesVals = GetSeriesPlotAreas;
            }

            // Resets the bounds and data types so that results from an earlier call do not carry
            // into this one.
            _minY = _maxY = _minX = _maxX = _minXp = _minYp = double.NaN;
            _deltaX = 0;
            // Per-x sums for stacking: positive values, non-positive values, and absolute values.
            // The ByGroup maps below hold the same sums split by stacking group index.
            var posValues = new Dictionary<double, double>();
            var negValues = new Dictionary<double, double>();
            var minValues = new Dictionary<double, double>();

            var posStackedValsByGroup = new Dictionary<int, Dictionary<double, double>>();
            var negStackedValsByGroup = new Dictionary<int, Dictionary<double, double>>();
            var minStackedValsByGroup = new Dictionary<int, Dictionary<double, double>>();

            _dataTypeX = _dataTypeY = null;
            _xvals = xvals;
            _nPts = 0;

            // _nPts counts the y values of every series before the visibility filter further down.
            int n = seriesList.Count;
            for (int i = 0; i < n; i++)
            {
                var vals = getSeriesVals(seriesList[i], 0);
                if (vals != null) _nPts += vals.Length;
            }
            // Shared x values widen the x range first; unlike series x values, they are not
            // checked with DataUtils.IsValid.
            if (xvals != null)
            {
                int count = xvals.Count;
                for (int i = 0; i < count; i++)
                {
                    var x = xvals[i];

                    if (double.IsNaN(_minX) || _minX > x)
                        _minX = x;
                    if (double.IsNaN(_maxX) || _maxX < x)
                        _maxX = x;
                    if (x > 0)
                        if (double.IsNaN(_minXp) || _minXp > x)
                            _minXp = x;
                    // Tracks the smallest distance between neighbours. For x = 1, 3, 4 the gaps
                    // are 2 then 1, so _deltaX ends as 1. Because 0 counts as unset, a repeated x
                    // sets it to 0 and the next nonzero gap replaces it: 1, 3, 3, 7 ends as 4.
                    if (i > 0)
                    {
                        var deltaX = Math.Abs(x - xvals[i - 1]);
                        if (!double.IsNaN(deltaX))
                        {
                            if (deltaX < _deltaX || _deltaX == 0)
                                _deltaX = deltaX;
                        }
                    }
                }

            }

            // Despite the names, these track the point index range 0 to length-1. At the end they
            // become the x range fallback when no series gave x bounds.
            double principalMinY = double.NaN, principalMaxY = double.NaN;

            for (int n1 = 0; n1 < n; n1++)
            {
                var series = seriesList[n1];
                // A series whose own chart type differs from the chart's is left out of the
                // stacking sums below.
                var isSecondaryAxis = series.ChartType != null && series.ChartType != series.Chart.ChartType;
                var visibility = series.Visibility;

                // Hidden and legend-only series contribute nothing to the ranges.
                if (visibility == SeriesVisibility.Hidden || visibility == SeriesVisibility.Legend)
                {
                    continue;
                }

                // Series x values are read only when the series has no axis of its own on the x
                // side (AxisY when rotated, AxisX otherwise), so a series with its own axis leaves
                // the shared x range alone.
                double[] xs = null;
                if (isRotated)
                {
                    if (series.AxisY == null)
                    {
                        xs = getSeriesVals(series, 1);
                    }
                }
                else
                {
                    if (series.AxisX == null)
                    {
                        xs = getSeriesVals(series, 1);
                    }
                }
                if (xs != null)
                {
                    // The x data type comes from the first series with a non-empty x array.
                    if (!_dataTypeX.HasValue && xs.Length != 0) _dataTypeX = series.GetDataType(1);
                    for (int j = 0; j < xs.Length; j++)
                    {
                        var x = xs[j];
                        if (DataUtils.IsValid(x))
                        {
                            if (double.IsNaN(_minX) || _minX > x)
                                _minX = x;
                            if (double.IsNaN(_maxX) || _maxX < x)
                                _maxX = x;
                            if (x > 0)
                                if (double.IsNaN(_minXp) || _minXp > x)
                                    _minXp = x;
                            if (j > 0)
                            {
                                // Uses the raw previous element, which may be invalid; a NaN
                                // difference is skipped.
                                var deltaX = Math.Abs(x - xs[j - 1]);
                                if (!double.IsNaN(deltaX))
                                {
                                    if (deltaX < _deltaX || _deltaX == 0)
                                        _deltaX = deltaX;
                                }
                            }
                        }
                    }
                }
                double[] ys = null;
                // A series with its own value axis (AxisX when rotated, AxisY otherwise) still
                // reads its values. However, it adds nothing to the y range, the y data type or
                // the stacking sums.
                var secondaryAxisRequired = false;
                if (isRotated)
                {
                    secondaryAxisRequired = series.AxisX != null;
                    ys = getSeriesVals(series, 0);
                }
                else
                {
                    secondaryAxisRequired = series.AxisY != null;
                    ys = getSeriesVals(series, 0);
                }
                if (ys != null)
                {
                    // Without x values, points sit at their indexes. Box-and-whisker series span 0
                    // to GetXItemCount()-1, and other series span 0 to ys.Length-1 unless shared
                    // xvals exist.
                    if (xs == null)
                    {
                        if (series is IBoxWhisker)
                        {
                            if (double.IsNaN(_minX) || _minX > 0)
                                _minX = 0;
                            if (double.IsNaN(_maxX) || _maxX < ((IBoxWhisker)series).GetXItemCount() - 1)
                                _maxX = ((IBoxWhisker)series).GetXItemCount() - 1;
                        }
                        else if (xvals == null)
                        {
                            if (double.IsNaN(_minX) || _minX > 0)
                                _minX = 0;
                            if (double.IsNaN(_maxX) || _maxX < ys.Length - 1)
                                _maxX = ys.Length - 1;
                        }
                    }
                    if (!_dataTypeY.HasValue && !secondaryAxisRequired)
                        _dataTypeY = series.GetDataType(0);

                    // The first series seeds the index range with 0 and its length-1. Later series
                    // widen it only when neither series nor shared x values exist, so series of 5
                    // and 8 points give 0 to 7.
                    if (double.IsNaN(principalMinY))
                        principalMinY = 0;
                    else if (xs == null && xvals == null)
                        principalMinY = Math.Min(principalMinY, 0);

                    if (double.IsNaN(principalMaxY))
                        principalMaxY = ys.Length - 1;
                    else if (xs == null && xvals == null)
                        principalMaxY = Math.Max(principalMaxY, ys.Length - 1);

                    if (!secondaryAxisRequired)
                    {
                        for (int j = 0; j < ys.Length; j++)
                        {
                            var y = ys[j];
                            // The stacking key is the point's x: the series x value, else the
                            // shared xvals entry, else the index j. Points with equal x across
                            // series therefore add up.
                            var x = xs != null && xs.Length > j ? xs[j] : xvals != null && xvals.Count > j ? xvals[j] : j;
                            if (DataUtils.IsValid(y))
                            {
                                if (double.IsNaN(_minY) || _minY > y)
                                    _minY = y;
                                if (double.IsNaN(_maxY) || _maxY < y)
                                    _maxY = y;

                                if (y > 0)
                                    if (double.IsNaN(_minYp) || _minYp > y)
                                        _minYp = y;

                                // Only series drawn with the chart's own chart type are stacked.
                                if (!isSecondaryAxis && stacking != Stacking.None)
                                {
                                    // One shared set of sums is used unless the chart is Bar or
                                    // Column with more than one stacking group.
                                    if (series.Chart.ChartType != ChartType.Bar && series.Chart.ChartType != ChartType.Column || (_stackingGroups == null || _groupCount <= 1))
                                    {
                                        // Zero goes into the negative sums, and minValues gathers
                                        // the total magnitude used later for percentages. For
                                        // example, y = 3 and -1 at one x give pos 3, neg -1 and
                                        // abs 4.
                                        if (y > 0)
                                        {
                                            if (!posValues.ContainsKey(x))
                                                posValues[x] = y;
                                            else
                                                posValues[x] += y;
                                        }
                                        else
                                        {
                                            if (!negValues.ContainsKey(x))
                                                negValues[x] = y;
                                            else
                                                negValues[x] += y;
                                        }
                                        if (!minValues.ContainsKey(x))
                                            minValues[x] = Math.Abs(y);
                                        else
                                            minValues[x] += Math.Abs(y);
                                    }
                                    else
                                    {
                                        // A series missing from the group map falls into group 0,
                                        // because TryGetValue leaves 0.
                                        int groupIndex = 0;
                                        _stackingGroups.TryGetValue(n1, out groupIndex);

                                        if (y > 0)
                                        {
                                            if (!posStackedValsByGroup.Keys.Contains(groupIndex))
                                            {
                                                posStackedValsByGroup[groupIndex] = new Dictionary<double, double>();
                                            }
                                            Dictionary<double, double> posValsByGroup = posStackedValsByGroup[groupIndex];
                                            if (!posValsByGroup.ContainsKey(x))
                                                posValsByGroup[x] = y;
                                            else
                                                posValsByGroup[x] += y;
                                        }
                                        else
                                        {
                                            if (!negStackedValsByGroup.Keys.Contains(groupIndex))
                                            {
                                                negStackedValsByGroup[groupIndex] = new Dictionary<double, double>();
                                            }
                                            Dictionary<double, double> negValsByGroup = negStackedValsByGroup[groupIndex];
                                            if (!negValsByGroup.ContainsKey(x))
                                                negValsByGroup[x] = y;
                                            else
                                                negValsByGroup[x] += y;
                                        }


                                        if (!minStackedValsByGroup.Keys.Contains(groupIndex))
                                        {
                                            minStackedValsByGroup[groupIndex] = new Dictionary<double, double>();
                                        }
                                        Dictionary<double, double> minValsByGroup = minStackedValsByGroup[groupIndex];
                                        if (!minValsByGroup.ContainsKey(x))
                                            minValsByGroup[x] = Math.Abs(y);
                                        else
                                            minValsByGroup[x] += Math.Abs(y);
                                    }
                                }
                            }
                        }
                    }
                }

                // The series may report its own data rectangle, computed from the bounds gathered
                // so far, which may still be NaN. A returned rectangle only widens the ranges,
                // with Top as min y and Bottom as max y.
                var r = series.GetDataRect(new C1.Chart._Rect(_minX, _minY, _maxX - _minX, _maxY - _minY));
                if (r != null)
                {
                    var rr = r.Value;

                    if (double.IsNaN(_minX) || _minX > rr.Left)
                        _minX = rr.Left;
                    if (double.IsNaN(_maxX) || _maxX < rr.Right)
                        _maxX = rr.Right;

                    if (double.IsNaN(_minY) || _minY > rr.Top)
                        _minY = rr.Top;
                    if (double.IsNaN(_maxY) || _maxY < rr.Bottom)
                        _maxY = rr.Bottom;
                }
            }

            // If nothing set the x range, it falls back to the point index range.
            if (double.IsNaN(_minX))
                _minX = principalMinY;
            if (double.IsNaN(_maxX))
                _maxX = principalMaxY;

            // With plain stacking, the y range must also hold the largest positive stack and the
            // most negative stack at any x. For example, positive sums 5 and 9 raise _maxY to 9 if
            // it was lower.
            if (stacking == Stacking.Stacked)
            {
                if (seriesList == null || seriesList.Count <= 0 ||
                    (seriesList[0].Chart.ChartType != ChartType.Bar && seriesList[0].Chart.ChartType != ChartType.Column) || (_stackingGroups == null || _groupCount <= 1))
                {
                    foreach (var vm in posValues.Keys)
                    {
                        if (posValues[vm] > _maxY)
                            _maxY = posValues[vm];
                    }
                    foreach (var vm in negValues.Keys)
                    {
                        if (negValues[vm] < _minY)
                            _minY = negValues[vm];
                    }
                }
                else
                {
                    // In the grouped case each group stacks separately, so the range covers the
                    // tallest and deepest stack of any group.
                    foreach (var values in posStackedValsByGroup.Values)
                    {
                        foreach (var item in values.Keys)
                        {
                            if (values[item] > _maxY)
                            {
                                _maxY = values[item];
                            }
                        }
                    }
                    foreach (var values in negStackedValsByGroup.Values)
                    {
                        foreach (var item in values.Keys)
                        {
                            if (values[item] < _minY)
                            {
                                _minY = values[item];
                            }
                        }
                    }
                }
            }
            else if (stacking == Stacking.Stacked100pc)
            {
                // Percent stacking works in fractions of the absolute total, so the range restarts
                // at 0 and ends within -1 to 1.
                _minY = _maxY = 0;

                if (this.GroupCount <= 1 || (seriesList == null || seriesList.Count <= 0 ||
                     (seriesList[0].Chart.ChartType != ChartType.Bar && seriesList[0].Chart.ChartType != ChartType.Column) || (_stackingGroups == null || _groupCount <= 1)))
                {
                    // Points whose absolute sum is 0 or infinite are skipped to avoid dividing by
                    // them. With pos 3, neg -1 and abs 4, the range becomes -0.25 to 0.75.
                    foreach (var vm in minValues.Keys)
                    {
                        var sumMin = minValues[vm];
                        if (double.IsInfinity(sumMin) || sumMin == 0)
                            continue;

                        double valPos = double.NaN, valNeg = double.NaN;
                        // TryGetValue leaves 0 when the x has no positive or negative sum, so the
                        // ratio is 0 and cannot move the range past its starting 0.
                        posValues.TryGetValue(vm, out valPos);
                        negValues.TryGetValue(vm, out valNeg);

                        if (!double.IsNaN(valPos))
                        {
                            _maxY = valPos / sumMin > _maxY ? valPos / sumMin : _maxY;
                            valPos = Math.Min(valPos / sumMin, _maxY);
                        }

                        if (!double.IsNaN(valNeg))
                        {
                            _minY = valNeg / sumMin < _minY ? valNeg / sumMin : _minY;
                            valNeg = Math.Max(valNeg / sumMin, _minY);
                        }
                    }

                    // Exposed through getStackedAbsSum(double).
                    this._stackedSums = minValues;
                }
                else
                {
                    // Same computation per stacking group, with each group divided by its own
                    // absolute sums.
                    foreach (var key in minStackedValsByGroup.Keys)
                    {
                        var minValsByGroup = minStackedValsByGroup[key];
                        var groupIndex = key;
                        foreach (var item in minValsByGroup.Keys)
                        {
                            var sum = minValsByGroup[item];
                            if (double.IsInfinity(sum) || sum == 0)
                                continue;

                            // A group may hold only positive or only negative values, so either
                            // map can be absent.
                            Dictionary<double, double> posValsByGroup = posStackedValsByGroup.Count > 0 && posStackedValsByGroup.Keys.Contains(groupIndex) ? posStackedValsByGroup[groupIndex] : null;
                            Dictionary<double, double> negValsByGroup = negStackedValsByGroup.Count > 0 && negStackedValsByGroup.Keys.Contains(groupIndex) ? negStackedValsByGroup[groupIndex] : null;

                            double valPos = double.NaN, valNeg = double.NaN;
                            if (posValsByGroup != null)
                                posValsByGroup.TryGetValue(item, out valPos);
                            if (negValsByGroup != null)
                                negValsByGroup.TryGetValue(item, out valNeg);

                            if (!double.IsNaN(valPos))
                            {
                                _maxY = valPos / sum > _maxY ? valPos / sum : _maxY;
                                valPos = Math.Min(valPos / sum, _maxY);
                            }

                            if (!double.IsNaN(valNeg))
                            {
                                _minY = valNeg / sum < _minY ? valNeg / sum : _minY;
                                valNeg = Math.Max(valNeg / sum, _minY);
                            }
                        }
                    }

                    // Exposed through getStackedAbsSum(int, double).
                    this._stackedSumsByGroup = minStackedValsByGroup;
                }
            }

            // Log axes cannot show values <= 0, so the minimum becomes the smallest positive
            // value, or 1 if there is none. When rotated the roles swap, so logx adjusts _minY and
            // logy adjusts _minX. For example, y values 0, 5, 20 with logy give _minY = 5.
            if (logx)
            {
                if (isRotated)
                    _minY = double.IsNaN(_minYp) ? 1 : _minYp;
                else
                    _minX = double.IsNaN(_minXp) ? 1 : _minXp;
            }

            if (logy)
            {
                if (isRotated)
                    _minX = double.IsNaN(_minXp) ? 1 : _minXp;
                else
                    _minY = double.IsNaN(_minYp) ? 1 : _minYp;
            }

        }

        /// <summary>
        /// Each distinct non-negative StackingGroup counts as one group, and all negative values
        /// together count as one more. For example, groups 0, 0, 1, -1, -1 give 2 + 1 = 3.
        /// </summary>
        private void AnalyzeMinNGroups()
        {
            if (_stackingGroups == null)
                return;
            var i = _stackingGroups.Where(p => p.Value < 0).Select(p => p.Value).Count();
            var j = _stackingGroups.Where(p => p.Value >= 0).Select(p => p.Value).Distinct().Count();
            _groupCount = j + (i > 0 ? 1 : 0);
        }

        /// <summary>
        /// Records each series' StackingGroup by its position in the list. Analyse looks groups up
        /// by that same position, so it must get the list in the same order. A GroupCount above 1
        /// is what enables grouped sums for bar and column charts.
        /// </summary>
        internal void SetStackingGroups(IList<ISeries> seriesList)
        {
            _stackingGroups = new Dictionary<int, int>();
            _groupCount = 0;
            for (int i = 0; i < seriesList.Count; i++)
            {
                int sGroupIndex = seriesList[i].StackingGroup;
                _stackingGroups.Add(i, sGroupIndex);
            }
            AnalyzeMinNGroups();
        }
        internal Dictionary<int, int> StackingGroups { get { return _stackingGroups; } }
        internal int GroupCount { get { return _groupCount; } }

        /// <summary>
        /// Gets minimal data value on the y axis.
        /// </summary>
        /// <returns>Mimimal data value on the y axis.</returns>
        public double getMinY() { return _minY; }
        /// <summary>
        /// Gets maximum data value on the y axis.
        /// </summary>
        /// <returns>Maximum data value on the y axis.</returns>
        public double getMaxY() { return _maxY; }
        /// <summary>
        /// Gets minimum data value on the x axis.
        /// </summary>
        /// <returns>Minimum data value on the x axis.</returns>
        public double getMinX() { return _minX; }
        /// <summary>
        /// Gets maximum data value on the x axis.
        /// </summary>
        /// <returns>Maximum data value on the x axis.</returns>
        public double getMaxX() { return _maxX; }
        /// <summary>
        /// Gets miimum data value which is greater the zero on the x axis. Used for logarithmic scaling.
        /// </summary>
        /// <returns>Miimum data value which is greater the zero on the x axis.</returns>
        public double getMinXp() { return _minXp; }
        /// <summary>
        /// Gets miimum data value which is greater the zero on the y axis. Used for logarithmic scaling.
        /// </summary>
        /// <returns>Miimum data value which is greater the zero on the y axis.</returns>
        public double getMinYp() { return _minYp; }
        /// <summary>
        /// Gets minimum difference betwen adjacent x values.
        /// </summary>
        /// <returns>Minimum difference betwen adjacent x values.</returns>
        public double getDeltaX() { return _deltaX; }
        /// <summary>
        /// Gets type of data on the X axis.
        /// </summary>
        /// <returns>Type of data on the X axis.</returns>
        public DataType? GetDataTypeX() { return _dataTypeX; }
        /// <summary>
        /// Gets type of data on the Y axis.
        /// </summary>
        /// <returns>Type of data on the Y axis.</returns>
        public DataType? GetDataTypeY() { return _dataTypeY; }

        /// <summary>
        /// Gets sum of absolute values in the specified data point for the stacked (and stacked100%) data.
        /// </summary>
        /// <param name="key">Index of the  data point in the series.</param>
        /// <returns>Sum of absolute values in the specified data point.</returns>
        public double getStackedAbsSum(double key)
        {
            // Returns 0 when the x key has no stored sum (TryGetValue leaves 0) or the stored sum
            // is NaN.
            double val = double.NaN;
            _stackedSums.TryGetValue(key, out val);
            if (double.IsNaN(val))
                return 0;
            return val;
        }

        /// <summary>
        /// Gets sum of absolute values in the specified data point for the stacked group.
        /// </summary>
        /// <param name="key">Index of the  data point in the series.</param>
        /// <param name="groupIndex">Index of stacking group.</param>
        /// <returns>Sum of absolute values in the specified data point.</returns>
        public double getStackedAbsSum(int groupIndex, double key)
        {
            // An unknown group or x key yields 0 rather than an exception.
            Dictionary<double, double> valsByGroup = null;
            _stackedSumsByGroup.TryGetValue(groupIndex, out valsByGroup);
            if (valsByGroup == null)
                return 0;
            double val = double.NaN;
            valsByGroup.TryGetValue(key, out val);
            if (double.IsNaN(val))
                return 0;
            return val;
        }

        /// <summary>
        /// Returns the list of x values passed to the analysis.
        /// </summary>
        /// <returns></returns>
        public List<double> getXVals()
        {
            // Returns the same list instance that was passed to Analyse.
            return _xvals;
        }

        /// <summary>
        /// Gets total number of data points in all series.
        /// </summary>
        public int NPts { get { return _nPts; } }

        /// <summary>
        /// Default getter that reads values directly from the series.
        /// </summary>
        double[] GetSeriesVals(ISeries s, int i)
        {
            return s.GetValues(i);
        }

        /// <summary>
        /// Getter used for histogram charts, taking values from HistogramPlotter with a null third
        /// argument.
        /// </summary>
        double[] GetSeriesPlotAreas(ISeries s, int i)
        {
            return HistogramPlotter.GetValues(s, i, null);
        }

    }

}
