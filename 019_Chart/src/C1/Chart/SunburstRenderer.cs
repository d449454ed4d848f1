using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace C1.Chart
{
    /// <summary>
    /// Implemented for the rendering sunburst or multilevel pie chart.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class SunburstRenderer : PieRenderer
    {
        #region Private fields
        private int _rootIndex = 0;
        private int _itemIndex = 0;
        private double _sum = 0;
        private int _sctors = 1;
        private List<string> _legendLabelsList = new List<string>();
        private List<double> _valuesList =  new List<double>();
        private List<string> _namesList = new List<string>();

        private List<TreeItem> _parentList = new List<TreeItem>();
        private Dictionary<int, TreeItem> _indexItemsDic = new Dictionary<int, TreeItem>();
        private List<TreeItem> _originalItems = new List<TreeItem>();
        private List<TreeItem> _currentItems = new List<TreeItem>();
        private Dictionary<Slice, TreeItem> _selectedSlices = new Dictionary<Slice, TreeItem>();
        #endregion

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="SunburstRenderer"/> class.
        /// </summary>
        /// <param name="chart">The sunburst or multilevel pie chart bound to this renderer object.</param>
        public SunburstRenderer(IPieChart chart) : base(chart)
        {
        }

        #endregion

        /// <summary>
        /// Prepares the hierarchical items of the sunburst or multilevel pie chart.
        /// </summary>
        /// <param name="itemsSource">The collection of hierarchical items.</param>
        /// <param name="binding">A string for data binding.</param>
        /// <param name="bindingName">A string for item name.</param>
        /// <param name="childItemsPath">A string for child items path.</param>
        /// <param name="names">Output name list.</param>
        /// <param name="legendLabels">Output legend label list.</param>
        /// <param name="values">Output values list.</param>
        public void PrepareHierarchicalItems(object itemsSource, string binding, string bindingName, string childItemsPath,
            out List<string> names, out List<string> legendLabels, out List<double> values)
        {
            // All lists and indexes are cleared before extracting, so item indexes start again at
            // 0 on every call.
            Reset();

            _originalItems = _currentItems = HierarchicalUtils.Extract(itemsSource, binding, bindingName, childItemsPath);
            // ProcessTreeItem sets levels, indexes, parent links and the ring count, and returns
            // the sum of the absolute root values.
            _sum = ProcessTreeItem(_currentItems, _sctors);

            names = _namesList;
            legendLabels = _legendLabelsList;
            values = _valuesList;
        }

        #region Overrides

        /// <summary>
        /// Calculates selected angle.
        /// </summary>
        /// <param name="selIdx">Selected Item index.</param>
        /// <param name="vals">Item values list.</param>
        /// <returns>Angle value.</returns>
        protected override double GetRotation(int selIdx, double[] vals = null)
        {
            // Items are looked up by their flat index. The rotation uses the values summed along
            // the tree, not the vals array.
            TreeItem treeItem = _indexItemsDic[selIdx];
            double sum2 = GetPrevSum(treeItem);
            return 360 * (sum2 + Math.Abs(0.5 * treeItem.Value)) / _sum;
        }

        /// <summary>
        /// Calculates sum of all values.
        /// </summary>
        /// <param name="vals">Values list.</param>
        /// <returns>Sum.</returns>
        public override double GetSum(double[] vals = null)
        {
            return _sum;
        }

        /// <summary>
        /// Renders the angular sectors.
        /// </summary>
        /// <param name="engine">The <see cref="IRenderEngine"/> to use.</param>
        /// <param name="vals">The values.</param>
        /// <param name="radius">The pie external radius.</param>
        /// <param name="innerRadius">The pie external internal radius.</param>
        /// <param name="startAngle">The angle where the sectors start.</param>
        /// <param name="offset">The distance between sectors.</param>
        /// <param name="igr">The index of the pie group inside a multi pie chart, in case igr=0 this is a normal pie renderer.</param>
        protected override void RenderPie(IRenderEngine2 engine, double[] vals, double radius, double innerRadius, double startAngle, double offset, int igr = 0)
        {
            _selectedSlices.Clear();

            double sum = GetSum();
            // Rings start at level 1. The selected slices are gathered during the traversal and
            // drawn afterwards.
            RenderSectors(engine, Center.X, Center.Y, _currentItems, sum, radius, innerRadius, startAngle, 2 * Math.PI, offset, 1);

            if (_selectedSlices.Keys.Count > 0)
            {
                /* render selected items on top. */
                _selectedSlices.Keys.ToList().ForEach(selSlice =>
                {
                    var item = _selectedSlices[selSlice];
                    var clr = Chart.GetColor(item.RootIndex);
                    engine.SetFill(clr);
                    engine.SetStroke(clr);

                    var style = ((IStyleProvider)Chart).GetStyle("Selected");
                    if (style != null)
                    {
                        if (style.Fill != null)
                            engine.SetFill(style.Fill);
                        if (style.Stroke != null)
                            engine.SetStroke(style.Stroke);
                        engine.SetStrokeThickness(style.StrokeThickness);
                        if (style.StrokePattern != null)
                            engine.SetStrokePattern(style.StrokePattern);
                    }

                    RenderSelectedSlice(engine, selSlice);

                    // Selection flags are cleared after drawing, so the next pass sets them again
                    // from SelectedIndex.
                    _selectedSlices[selSlice].IsSelected = false;
                });
            }
        }


        private void RenderSectors(IRenderEngine2 engine, double x, double y, List<TreeItem> items, double abssum, double r, double irad, double startAngle, double endAngle, double offset, double current)
        {
            double selOffset = Chart.SelectedItemOffset;
            bool reversed = Chart.Reversed;
            int nv = items.Count;

            double angle = startAngle;
            // Each tree level gets a ring of equal thickness between irad and r. For example,
            // r=100, irad=40 with 3 levels gives 20 per ring; level 1 covers 40..60.
            double delta = (r - irad) / _sctors;
            var or = r - (_sctors - current) * delta;
            var oir = irad + (current - 1) * delta;
            for (int i = 0; i < nv; i++)
            {
                double xoffset = x;
                double yoffset = y;
                // Colours are set only for root items. Children keep the brush of their root, so
                // each branch shares one colour.
                if (current == 1)
                {
                    /* apply default outline */
                    var clr = ChartBase.GetColor(i);
                    engine.SetStroke(clr);
                    engine.SetStrokePattern(null);
                    engine.SetStrokeThickness(1);

                    /* apply user-defined default values */
                    clr = AddTransparency(clr);
                    engine.SetFill(clr);
                }

                var item = items[i];

                // compute this item abs value
                double curabs = Math.Abs(item.Value);

                // start sweeping
                var sweep = Math.Abs(curabs - abssum) < 1e-10 ? endAngle : endAngle * curabs / abssum;
                bool isSelected = Chart.SelectionMode == ChartSelectionMode.Point && item.Index == Chart.SelectedIndex;

                if (isSelected)
                {
                    item.IsSelected = isSelected;
                }
                // Children of a selected parent are marked selected as well. Only the topmost
                // selected item moves out, and its children follow by using its moved center.
                isSelected = item.IsSelected;
                // compute offset if selected
                double off = (isSelected && ((item.ParentItem == null || !item.ParentItem.IsSelected))) ? selOffset * or : offset;
                double radAngle = reversed ? angle - 0.5 * sweep : angle + 0.5 * sweep;

                // compute offset if selected
                if (off > 0)
                {
                    xoffset += off * Math.Cos(radAngle);
                    yoffset += off * Math.Sin(radAngle);
                }

                // straight angle?
                if (sweep >= 2 * Math.PI)
                {
                    xoffset = x;
                    yoffset = y;
                }

                if (item.HasItems)
                {
                    // Children share the parent's angular span, taking their part of the parent's
                    // absolute value. Inner rings are drawn before this ring, with no offset of
                    // their own.
                    RenderSectors(engine, xoffset, yoffset, item.Items, curabs, r, irad, angle, sweep, 0, current + 1);
                }

                if (isSelected)
                {
                    Slice s = new Slice
                    {
                        SliceIndex = item.Index,
                        CenterX = xoffset,
                        CenterY = yoffset,
                        Radius2 = or,
                        InnerRadius = oir,
                        Angle = angle,
                        Sweep = sweep
                    };
                    // Slice is used as the key by reference, because each selected item creates a
                    // new instance.
                    _selectedSlices.Add(s, item);
                }
                else
                {
                    RenderSlice(engine, xoffset, yoffset, radAngle, item.Index, or, oir, angle, sweep, item.IsSelected);
                }
                // update angle
                if (reversed)
                    angle -= sweep;
                else
                    angle += sweep;
            }
        }

        private void Reset()
        {
            _rootIndex = _itemIndex = 0;
            _sum = 0;
            _sctors = 1;
            _valuesList.Clear();
            _namesList.Clear();
            _legendLabelsList.Clear();
            _indexItemsDic.Clear();
            _parentList.Clear();

            _currentItems.Clear();

            _selectedSlices.Clear();
        }

        private double GetPrevSum(TreeItem item)
        {
            double sum = 0;
            var parent = item.ParentItem;
            if (parent != null)
            {
                foreach (var child in parent.Items)
                {
                    if (child == item)
                        break;
                    sum += Math.Abs(child.Value);
                }

                sum += GetPrevSum(parent);
            }
            else
            {
                foreach (var root in _currentItems)
                {
                    if (root == item)
                        break;
                    sum += Math.Abs(root.Value);
                }
            }

            return sum;
        }

        private double ProcessTreeItem(List<TreeItem> items, int level)
        {
            int currentLevel = level;
            double sum = 0d;

            // _sctors ends up as the deepest level found, and that decides the ring thickness.
            if (_sctors < currentLevel)
            {
                _sctors = currentLevel;
            }

            items.ForEach(item =>
            {
                double value;
                if (currentLevel == 1)
                {
                    item.RootIndex = _rootIndex++;
                    _legendLabelsList.Add(item.Name);
                }

                /* process sub item recursively */
                if (item.HasItems)
                {
                    // _parentList works as a stack, so each child's ParentItem is the item whose
                    // children are being handled.
                    _parentList.Add(item);
                    value = ProcessTreeItem(item.Items, currentLevel + 1);
                }
                else
                {
                    value = item.Value;
                }

                item.ParentItem = null;
                if (_parentList.Count > 0)
                {
                    item.ParentItem = _parentList[_parentList.Count - 1];
                }

                // A parent's value is replaced by the sum of its children's absolute values, which
                // keeps the child sweeps inside the parent's span.
                item.Value = value;
                item.Index = _itemIndex;
                /* insert current item */
                _valuesList.Add(value);
                _namesList.Add(item.Name);
                _indexItemsDic.Add(_itemIndex++, item);

                sum += Math.Abs(value);

            });

            if (_parentList.Count > 0)
            {
                _parentList.RemoveAt(_parentList.Count - 1);
            }

            return sum;
        }
        #endregion

        #region Public properties.

        private Dictionary<int, TreeItem> IndexItemsDic { get { return _indexItemsDic; } }

        /// <summary>
        /// Get the <see cref="TreeItem"/> with the given index.
        /// </summary>
        /// <param name="i">The given index.</param>
        /// <returns>TreeItem with the given index.</returns>
        public TreeItem GetTreeItem(int i)
        {
            if (IndexItemsDic != null && IndexItemsDic.ContainsKey(i))
            {
                return IndexItemsDic[i];
            }
            return null;
        }

        /// <summary>
        /// Get the item with the given index.
        /// </summary>
        /// <param name="childItemsPath">The child items path.</param>
        /// <param name="i">The given index.</param>
        /// <returns>Item with the given index.</returns>
        public object GetItem(string childItemsPath, int i)
        {
            var item = GetTreeItem(i);
            if (item != null)
            {
                return string.IsNullOrEmpty(childItemsPath) ? item.OriginalFlatItems : item.OriginalItem;
            }
            return null;
        }

        /// <summary>
        /// Gets or sets current items that display on chart.
        /// </summary>
        public List<TreeItem> CurrentItems
        {
            get
            {
                return _currentItems;
            }
            set
            {
                // Setting the items clears the lists and indexes without calling Reset, so the
                // assigned list itself is kept intact.
                _currentItems = value;
                _rootIndex = _itemIndex = 0;
                _sctors = 1;
                _valuesList.Clear();
                _namesList.Clear();
                _legendLabelsList.Clear();
                _indexItemsDic.Clear();
                _parentList.Clear();
                _selectedSlices.Clear();
                _sum = ProcessTreeItem(_currentItems, 1);
            }
        }

        /// <summary>
        /// Gets the original collection of hierarchical items.
        /// </summary>
        public List<TreeItem> OriginalItems
        {
            get
            {
                return _originalItems;
            }
        }

        #endregion

    }
}
