using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Reflection;

namespace C1.Chart.Standard
{
    /// <summary>
    /// Represents a data series that displays as a group box with individual items overlaid.
    /// </summary>
    public class BoxWhisker : Series, IBoxWhisker, ISeries, IStyleProvider
    {
        /// <summary>
        /// Gets or sets whether to show the Mean line.
        /// </summary>
        public bool ShowMeanLine { get; set; }

        /// <summary>
        /// Gets or sets whether to show the inner points.
        /// </summary>
        public bool ShowInnerPoints { get; set; }

        #region helper

        /// <summary>
        /// The helper is created on first use from the pairs read at that moment, then reused.
        /// Nothing here rebuilds it, so later changes to the data or bindings are not reflected.
        /// </summary>
        BoxWhiskerHelper _helper;
        BoxWhiskerHelper m_ => _helper ?? (_helper = new BoxWhiskerHelper(this, GetXValuePairs()));

        /// <summary>
        /// Returns null when there is no data source or no X binding. Otherwise it returns one pair
        /// per item, in source order, even when both values are missing. A missing X becomes null,
        /// and a missing or null Y becomes NaN.
        /// </summary>
        internal List<Tuple<object, double>> GetXValuePairs()
        {
            List<Tuple<object, double>> list = null;
            IEnumerable source = GetDataSource();
            string xBinding = GetBindingX();
            string yBinding = GetBinding();
            if (source != null && !string.IsNullOrEmpty(xBinding))
            {

                IEnumerable itemSource = source;
                list = new List<Tuple<object, double>>();
                if (itemSource == null && source is IListSource)
                {
                    itemSource = (source as IListSource).GetList();
                }
                if (itemSource != null)
                {
                    foreach (var item in itemSource)
                    {
                        object x = null;
                        double y;
                        // Data rows are read by column name. A missing column throws inside the
                        // indexer, and the throw is caught, so it yields null X or NaN Y instead
                        // of failing the whole read.
                        var rowView = item as DataRowView;
                        if (rowView != null)
                        {
                            try
                            {
                                x = rowView[xBinding];
                            }
                            catch
                            {
                                x = null;
                            }
                            object yObj = null;
                            try
                            {
                                yObj = rowView[yBinding];
                            }
                            catch
                            {
                                yObj = null;
                            }
                            if (yObj != null)
                            {
                                y = DataUtils.ToDouble(yObj);
                            }
                            else
                            {
                                y = double.NaN;
                            }
                        }
                        else
                        {
                            // Other items are read through public instance properties looked up by
                            // name for each item. Fields and nested paths are not resolved.
                            var prop = item.GetType().GetProperty(xBinding);
                            if (prop != null)
                            {
                                x = prop.GetValue(item, null);
                            }
                            var prop1 = item.GetType().GetProperty(yBinding);
                            if (prop1 != null)
                            {
                                var yObj = prop1.GetValue(item, null);
                                if (yObj != null)
                                {
                                    y = DataUtils.ToDouble(yObj);
                                }
                                else
                                {
                                    y = double.NaN;
                                }
                            }
                            else
                            {
                                y = double.NaN;
                            }
                        }

                        // Every item adds exactly one pair, so the list length equals the item
                        // count.
                        list.Add(new Tuple<object, double>(x, y));
                    }
                }

            }
            return list;
        }

        List<object> IBoxWhisker.UpdateXItems(List<object> items)
        {
            return m_.UpdateXItems(items);
        }

        int IBoxWhisker.GetXItemCount()
        {
            return m_.GetXItemCount();
        }

        List<BoxData> IBoxWhisker.GetBoxData()
        {
            return m_.GetBoxData();
        }

        #endregion

        #region override
        ///<inheritdoc />
        public override double[] GetValues(int dim)
        {
            // Dimension 0 comes from the helper instead of the base series. All other dimensions
            // use the base implementation.
            if (dim == 0)
            {
                return m_.GetValues();
            }
            else
            {
                return base.GetValues(dim);
            }
        }

        /// <summary>
        /// Item lookup also goes through the helper, so index i follows the helper's ordering,
        /// matching GetValues(0).
        /// </summary>
        object ISeries.GetItem(int i)
        {
            return m_.GetItem(i);
        }

        #endregion

        #region properties

        /// <summary>
        /// Gets or sets how the quartile values should be calculated for odd and even numbers of data points.
        /// </summary>
        public QuartileCalculation QuartileCalculation { get; set; } = QuartileCalculation.ExclusiveMedian;

        /// <summary>
        /// Gets or sets whether the outliers should be shown.
        /// </summary>
        public bool ShowOutliers { get; set; } = true;

        /// <summary>
        /// Gets or sets the width of the gap between categories in the chart. 
        /// </summary>
        /// <remarks>
        /// The value of the GapWidth can range from 0 to 5.Think of this as the ratio between the size 
        /// of the gap between data points and the size of each data point. 
        /// For example, using a value of 2 will result in gaps that are twice as big as the individual data points.
        /// </remarks>
        public double GapWidth { get; set; } = 0.1;

        /// <summary>
        /// Gets or sets the width of the group in a chart as a percentage of the overall width of the plot area.
        /// </summary>
        public double GroupWidth { get; set; } = 0.8;

        /// <summary>
        /// Gets or sets whether to show the mean marks.
        /// </summary>
        public bool ShowMeanMarks { get; set; } = true;

        #endregion

        #region ctor

        /// <summary>
        /// Initiliaze new instance of BoxWhisker.
        /// </summary>
        public BoxWhisker()
        {
        }

        #endregion
    }

}
