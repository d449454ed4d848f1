/*
 * Fills text templates such as data labels with values from a hit-test result. The constructor
 * stores the series name, x, y, value and point index in a dictionary. Replace finds each {tag} or
 * {tag:format} with a regular expression and hands the tag and format to Compute. Compute resolves
 * standard tags from the hit-test info first, then from the stored dictionary, then from the data
 * item, and formats the result. Unresolved tags become empty strings.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.ComponentModel;

namespace C1.Chart
{
    /// <summary>
    /// Contains logic of processing data labels with keywords on the next format:
    /// {keyword}, {keyword:format}
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class Keywords
    {
        /// <summary>
        /// Values set by the constructor, read by Compute when its switch finds no value.
        /// </summary>
        Dictionary<string, object> _values;
        private HitTestInfo _ht;

        /// <summary>
        /// Initializes a new instance of <see cref="Keywords"/>.
        /// </summary>
        /// <param name="ht"><see cref="HitTestInfo"/> object used to initialize the new instance of <see cref="Keywords"/>.</param>
        public Keywords(HitTestInfo ht)
        {
            _values = new Dictionary<string, object>();

            _ht = ht;

            // Without a series only value is stored, and pointIndex is stored only for a
            // non-negative index.
            if (ht.Series != null)
            {
                this["seriesName"] = ht.Series.Name;
                this["x"] = ht.X;
                this["y"] = this["value"] = ht.Y;
            }
            else
            {
                this["value"] = ht.Y;
            }

            if (ht.PointIndex >= 0)
            {
                this["pointIndex"] = ht.PointIndex;
            }
        }

        /// <summary>
        /// Reading a name that was never set throws, as Dictionary's indexer does, which is why
        /// Compute uses TryGetValue instead.
        /// </summary>
        [IndexerName("c")]
        internal object this[string name]
        {
            get
            {
                return _values[name];
            }
            set
            {
                _values[name] = value;
            }
        }

        private string Compute(string tag, string format)
        {
            string result = "";

            object v = null;

            switch (tag)
            {
                // standard keywords
                case "x":
                    // With no format the axis label text is used. With a format the raw value is
                    // used so that the format can apply, as in {x:n1}.
                    v = string.IsNullOrEmpty(format) ? _ht.XLabel : _ht.X;
                    break;
                case "value":
                case "y":
                    v = string.IsNullOrEmpty(format) ? _ht.YLabel : _ht.Y;
                    break;
                case "seriesName":
                    if (_ht.Series == null)
                        break;
                    v = _ht.Series.Name;
                    break;
                case "pointIndex":
                    if (_ht.PointIndex < 0)
                        break;
                    v = _ht.PointIndex;
                    break;
                // Pie charts take the slice name at the point index, and other charts treat name
                // like x.
                case "name":
                    var pieChart = _ht.Chart as IPieChart;
                    if (pieChart != null)
                    {
                        var names = pieChart.GetNames();
                        if (names == null || _ht.PointIndex < 0 || _ht.PointIndex >= names.Length)
                            break;
                        v = names[_ht.PointIndex];
                    }
                    else
                        v = string.IsNullOrEmpty(format) ? _ht.XLabel : _ht.X;
                    break;
                // Gives the point's percentage. In a pie with more than one group, it is the
                // point's share of the group's absolute sum. In a sunburst, it is the item's value
                // over the chart total. Otherwise it is the value over the pie sum, so values 1
                // and 3 with sum 4 give 75 for point 1.
                case "p":
                    {
                        IMultiPieChart mpie = RenderUtils.AsMultiPie(_ht.Chart);
                        if (mpie != null && mpie.NGroups > 1)
                        {
                            double[] values = mpie.GetValues(_ht.GroupIndex);
                            double sum = DataUtils.GetAbsSum(values);
                            if (_ht.PointIndex < 0 || _ht.PointIndex >= values.Length || sum == 0)
                                break;

                            v = 100.0 * values[_ht.PointIndex] / sum;
                            break;
                        }
                        else
                        {
                            var sb = _ht.Chart as ISunburst;
                            if (sb != null)
                            {
                                var treeItem = sb.GetTreeItem(_ht.PointIndex);
                                if (treeItem == null)
                                    break;
                                var total = (_ht.Chart as IPieChart).GetSum();
                                if (total == 0)
                                    break;
                                v = 100.0 * treeItem.Value / total;
                            }
                            else
                            {
                                var pie = _ht.Chart as IPieChart;
                                if (pie == null)
                                    break;

                                double[] values = pie.GetValues();
                                double sum = pie.GetSum();
                                if (_ht.PointIndex < 0 || _ht.PointIndex >= values.Count() || sum == 0)
                                    break;

                                v = 100.0 * values[_ht.PointIndex] / sum;
                            }
                        }
                        break;
                    }
                // Percentage relative to the parent in a sunburst: a child's value over the sum of
                // its siblings including itself, or over the chart total for a top-level item.
                case "P":
                    {
                        var sb = _ht.Chart as ISunburst;
                        if (sb == null)
                            break;
                        var treeItem = sb.GetTreeItem(_ht.PointIndex);
                        if (treeItem == null)
                            break;
                        if (treeItem.ParentItem == null)
                        {
                            var total = (_ht.Chart as IPieChart).GetSum();
                            if (total == 0)
                                break;
                            v = 100.0 * treeItem.Value / total;
                            break;
                        }
                        var sum = treeItem.ParentItem.Items.Sum(i => i.Value);
                        if (sum == 0)
                            break;
                        v = 100.0 * treeItem.Value / sum;
                    }
                    break;
                case "item":
                    v = _ht.Item;
                    break;
            }

            // A tag still without a value falls back to the stored keywords, then to a value of
            // the data item looked up by the tag through DataUtils.GetValue.
            if (v == null)
                _values.TryGetValue(tag, out v);

            if (v == null)
            {
                var item = _ht.Item;
                if (item != null)
                    v = DataUtils.GetValue(item, tag);
            }

            if (v != null)
            {
                // The format is inserted into a composite format string, so {y:n2} becomes
                // string.Format("{0:n2}", y).
                result = string.IsNullOrEmpty(format) ? v.ToString() : string.Format("{0:" + format + "}", v);
            }

            return result;
        }

        /// <summary>
        /// Replaces keywords with specified formats into their place.
        /// </summary>
        /// <param name="s">String with keywords.</param>
        /// <returns>Result string.</returns>
        public string Replace(string s)
        {
            // Null or empty input is returned unchanged.
            if (string.IsNullOrEmpty(s))
                return s;

            // Group 1 is the tag, up to the first colon, and group 3 is the format, up to the
            // first closing brace. "{x:HH:mm}" gives tag x with format HH:mm, while "{seriesName}"
            // gives an empty format.
            Regex regExTagFormat = new Regex(@"\{(.*?)(:(.*?))?\}");

            return regExTagFormat.Replace(s, m => Compute(m.Groups[1].Value, m.Groups[3].Value));
        }

    }
}
