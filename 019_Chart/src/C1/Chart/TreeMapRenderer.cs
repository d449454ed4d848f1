/*
 * Lays out and paints a treemap chart. Render trims the header and footer off the given area,
 * rebuilds the item tree from the chart's data and reserves legend space, then partitions and
 * draws the items, their data labels and the legend. CreateList turns the source data into
 * TreeItem nodes, sums leaf values up into their parents, sorts siblings by descending value and
 * mirrors them as TreeMapItem objects that carry color, rectangle and label. When CurrentItems
 * holds a drilled-down level, only that level is rebuilt and shown. Drawing fills _hitTestAreas,
 * while CreateList fills _itemToTreeItem; labels, HitTest and GetContent read both, so they
 * reflect the most recent Render.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
namespace C1.Chart
{
	/// <exclude/>
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public class TreeMapRenderer : ChartRendererBase, IRenderer
	{
		/// <summary>
		/// Full TreeItem tree built from the data source; CurrentRootIndex looks up top-level
		/// ancestors in it.
		/// </summary>
		private List<TreeItem> _itemList = new List<TreeItem>();
		/// <summary>
		/// Top-level TreeItem list of the level being shown: the roots of the whole tree, or
		/// CurrentItems when drilled down.
		/// </summary>
		private List<TreeItem> _processedItems = new List<TreeItem>();
		private ITreeMap _treeMap;
		private _Rect _chartRect;
		private double _sum;
		/// <summary>
		/// Deepest level reached by ProcessItems; ClearList sets it back to 1.
		/// </summary>
		private int _currLevel = 1;
		/// <summary>
		/// TreeMapItem roots that mirror ProcessedItems; drawing and legend labels come from here.
		/// </summary>
		private List<TreeMapItem> _items = new List<TreeMapItem>();
		private List<double> _values = new List<double>();
		private int _totalItems;
		private List<string> _categories = new List<string>();
		/// <summary>
		/// Rectangles recorded by DrawItems, each child before its parent; an area's position in
		/// this list is the point index used by HitTest and by labels.
		/// </summary>
		private List<IHitArea> _hitTestAreas = new List<IHitArea>();
		/// <summary>
		/// Maps each data object to its TreeMapItem. CreateNode fills it, and selection
		/// highlighting and GetContent read it; a data object that appears twice keeps the last
		/// node made for it.
		/// </summary>
		private Dictionary<object, TreeMapItem> _itemToTreeItem = new Dictionary<object, TreeMapItem>();
		/// <summary>
		/// When set, DrawTreeMap lays out only this item, scaled against its own value; ClearList
		/// resets it to null.
		/// </summary>
		private TreeMapItem _parentTmapItem;

		/// <exclude/>
		public TreeMapRenderer(ITreeMap treeMap) : base(treeMap)
		{
			_treeMap = treeMap;
		}

		/// <exclude/>
		public override void RenderChart(IChartBase chart, IRenderEngine engine, double x, double y, double w, double h)
		{
			this.Render(engine, x, y, w, h);
		}

		/// <exclude/>
		public void Render(IRenderEngine engine, double w, double h)
		{
			this.Render(engine, 0, 0, w, h);
		}

		/// <exclude/>
		public void Render(IRenderEngine engine, double x, double y, double w, double h)
		{
			// A zero-width or zero-height area draws nothing, not even titles or the legend, and
			// raises neither rendering event.
			if (w == 0 || h == 0)
			{
				return;
			}

			_Rect rect = new _Rect(x, y, w, h);
			// Each title call returns the remaining area, so the header takes space from the top,
			// then the footer from the bottom, before the legend and plot share what is left.
			rect = DrawTitle(engine, rect, _treeMap.Header, false);
			rect = DrawTitle(engine, rect, _treeMap.Footer, true);

			// The list is rebuilt on every render so data changes show up. This must run before
			// the legend is measured, because the legend labels come from _items.
			this.CreateList();

			var legend = _treeMap.Legend;
			rect = MeasureLegend(engine, legend, rect);

			_treeMap.OnRendering(engine, w, h);
			DrawTreeMap(engine, rect);
			_chartRect = rect;

			if (legend.Position != Position.None)
			{
				legend.Render(engine, LegendPosition, LegendRect);
			}
			else
			{
				legend.Render(engine, Position.None, LegendRect);
			}

			_treeMap.OnRendered(engine, w, h);
		}

		/// <exclude/>
		public string[] GetLegendLabels()
		{
			// One legend label per top-level item of the shown level, in descending value order
			// after SortItems.
			string[] arr = _items.Select(item => item.Label).ToArray();
			return arr;
		}

		/// <exclude/>
		public List<TreeMapItem> Items
		{
			get { return _items; }
		}

		private void DrawTreeMap(IRenderEngine engine, _Rect rect)
		{
			// reset hit test areas
			_hitTestAreas.Clear();

			_chartRect = rect;

			// draw treemap
			var allItems = _parentTmapItem == null ? _items : new List<TreeMapItem>() { _parentTmapItem };
			int maxDepth = _treeMap.MaxDepth;
			double actualSum = _parentTmapItem != null ? _parentTmapItem.Value : _sum;
			DrawTreeMapItems(engine, rect, allItems, actualSum, maxDepth);

			// draw data label
			DrawSecondaryAxisAndLabel(engine);
		}

		/// <summary>
		/// Returns the data object behind the top-level item at index in the shown level.
		/// </summary>
		internal object GetOriginalItemAt(int index)
		{
			// An out-of-range index returns null.
			if (index >= 0 && index < _processedItems.Count)
				return (_processedItems)[index].OriginalItem;

			return null;
		}

		private void ClearList()
		{
			_sum = 0;
			_items.Clear();
			_parentTmapItem = null;
			_values.Clear();
			_categories.Clear();
			_currLevel = 1;
			_itemToTreeItem.Clear();
		}

		/// <summary>
		/// Searches depth first, checking each node before its descendants and comparing data
		/// objects by reference; returns null when nothing matches.
		/// </summary>
		private TreeItem FindTreeItem(System.Collections.Generic.IList<TreeItem> treeItems, object originalItem)
		{
			foreach (var item in treeItems)
			{
				if (item.OriginalItem == originalItem)
					return item;

				TreeItem matchedItem = FindTreeItem(item.Items, originalItem);
				if (matchedItem != null)
					return matchedItem;
			}
			return null;
		}

		private void CreateList()
		{
			ClearList();
			if (_treeMap.Items != null)
			{
				// A non-empty CurrentItems means the view is drilled into one parent's children.
				if (CurrentItems != null && CurrentItems.Any())
				{

				   // Remembers which data object the shown level belongs to, so that level can be
				   // found again in a freshly built tree.
				   var originalItem = CurrentItems.First()?.ParentItem?.OriginalItem;
				  
					if (originalItem != null)
					{
						ProcessedItems.Clear();
						_itemList.Clear();
						// The tree is rebuilt from the source, then valued and sorted like the
						// shown level, so the node found below has children that reflect the
						// current data.
						_itemList = TreeItemsCreator.CreateNodes(_treeMap.Items, _treeMap.Binding, _treeMap.BindingName, _treeMap.ChildItemsPath);
						ProcessItems(_itemList, 1);
						SortItems(_itemList);

						TreeItem itemToGo = FindTreeItem(_itemList, originalItem);
			
						if (itemToGo != null)
						{
							// Takes a copy, so clearing ProcessedItems on the next build leaves
							// the tree node's own child list intact.
							var temp = new List<TreeItem>();
							temp.AddRange(itemToGo.Items);
							CurrentItems = temp;
						}

					}
					_processedItems = CurrentItems;
				}
				else
				{
					ProcessedItems.Clear();
					_itemList.Clear();
					// Both fields share one list here, so clearing one on the next build also
					// clears the other.
					_itemList = _processedItems = TreeItemsCreator.CreateNodes(_treeMap.Items, _treeMap.Binding, _treeMap.BindingName, _treeMap.ChildItemsPath);
				}

			}

			if (ProcessedItems != null && ProcessedItems.Count > 0)
			{
				// Values are summed bottom-up before sorting, because sorting compares the
				// computed parent sums. Example: children worth 3 and -2 become 3 and 2, giving
				// the parent 5, and _sum is 5 if that parent is the only root.
				_sum = ProcessItems(ProcessedItems, 1);
				SortItems(ProcessedItems);
				// Clears what ProcessItems added, so afterwards _values holds one value per node
				// in CreateNode order.
				_values.Clear();
				CreateNode(ProcessedItems, _items, 1, null);
				SetColor(_items);
			}
		}

		/// <summary>
		/// Sorts every level in place by descending Value, deepest levels first; equal values
		/// compare as 0, so List.Sort may reorder them.
		/// </summary>
		private void SortItems(List<TreeItem> items)
		{
			items.ForEach(d =>
							 {
								 if (d.HasItems)
								 {
									 SortItems(d.Items);
								 }
							 });
			items.Sort((a, b) => (b.Value > a.Value) ? 1 : ((b.Value < a.Value) ? -1 : 0));
		}

		private void CreateNode(List<TreeItem> items, List<TreeMapItem> treemapItems, int depth, TreeMapItem parentItem = null)
		{
			if ((items != null) && (items.Count > 0))
			{
				items.ForEach(item =>
						{
							TreeMapItem tmapItem = new TreeMapItem(_treeMap, _treeMap.DataLabel.Border ? 20 + 4 : 20);

							// Set Parent Item
							tmapItem.Parent = parentItem;
							tmapItem.Depth = depth;
							// A node built from flat data may have no OriginalItem; the first flat
							// record then stands for the node.
							tmapItem.Item = item.OriginalItem != null ? item.OriginalItem : item.OriginalFlatItems[0];

							if (tmapItem.Item != null)
							{
								_itemToTreeItem[tmapItem.Item] = tmapItem;
							}

							// Children are built before this node's Label and Value are set; each
							// child can raise this node's Max or lower its Min.
							if (item.HasItems)
							{
								// get child nodes
								CreateNode(item.Items, tmapItem.Items, depth + 1, tmapItem);
							}
							// An empty Name falls back to the value's ToString text; a value of
							// 12.5, for example, is labelled with that number.
							string label = !string.IsNullOrEmpty(item.Name) ? item.Name : item.Value.ToString();
							
							// Set Label and value
							tmapItem.Label = label;
							tmapItem.Value = item.Value;
							// Parent's Max and Min values
							if (parentItem != null)
							{
								if (item.Value > parentItem.Max) parentItem.Max = item.Value;
								if (item.Value < parentItem.Min) parentItem.Min = item.Value;
							}
							treemapItems.Add(tmapItem);
							_categories.Add(label);
							_values.Add(item.Value);
						});
			}
		}

		/// <summary>
		/// Returns the sum of the items' values and writes each parent's child sum back into its
		/// Value. Leaves read their Value member through GetNumericValue, and parents also append
		/// their sums to _values.
		/// </summary>
		private double ProcessItems(List<TreeItem> items, int depth)
		{
			double sum = 0;
			if (_currLevel < depth)
			{
				_currLevel = depth;
			}

			items.ForEach(item =>
					{
						double childSum = 0;
						if (item.HasItems)
						{
							childSum = ProcessItems(item.Items, depth + 1);
						   item.Value = childSum;
							_values.Add(childSum);
						}
						else
						{
							childSum = GetNumericValue(item, _values, "Value");
							item.Value = childSum;
						}
						sum += childSum;
			});
		   return sum;
		}

		/// <summary>
		/// Reads the member named by path and converts it to double. Null, NaN and infinities
		/// become 0, and negatives become their absolute value, so -4 becomes 4; the result is also
		/// appended to values.
		/// </summary>
		private double GetNumericValue(object value, List<double> values, string path)
		{
			object obj = null;
			double d = 0;

			if (!string.IsNullOrEmpty(path))
			{
				obj = DataUtils.GetValue(value, path);
			}

			if (obj != null)
				d = DataUtils.ToDouble(obj);

			if (double.IsNaN(d) || double.IsInfinity(d))
			{
				d = 0;
			}
			// treemap only accepts positive values
			d = Math.Abs(d);
			values.Add(d);
			return d;
		}

		/// <summary>
		/// Only int fills get 0.7 opacity; fills of any other type, including null, pass through
		/// unchanged.
		/// </summary>
		protected object AddTransparency(object fill)
		{
			if (fill is int)
			{
				fill = RenderUtils.SetOpacity(fill, 0.7);
			}

			return fill;
		}

		/// <summary>
		/// Top-level items take a palette color by their position. When drilled down, all of them
		/// take the color at CurrentRootIndex, which belongs to the drilled-into root. Deeper items
		/// inherit the color passed down from their parent; Fill uses the translucent form, while
		/// stroke and title use the solid color.
		/// </summary>
		private void SetColor(List<TreeMapItem> items, object color = null)
		{
			items.ForEach(item =>
					{
						int index = CurrentRootIndex >= 0 ? CurrentRootIndex : items.IndexOf(item);
						object itemcolor = color;
						if (item.Depth == 1)
						{
							itemcolor = _treeMap.GetColor(index);
						}

						var alphafactor = AddTransparency(itemcolor);

						//set the content's properties
						item.TitleFill = itemcolor;
						item.TitleStroke = itemcolor;
						item.Fill = alphafactor;
						item.Stroke = itemcolor;

						if(item.Items.Count > 0)
							SetColor(item.Items, itemcolor);
			});
		}

		private void DrawTreeMapItems(IRenderEngine engine, _Rect rect, List<TreeMapItem> items, double subsum, int maxDepth)
		{
			// A zero total, from all-zero values or no items, skips layout and drawing and leaves
			// no hit areas and therefore no labels.
			if (subsum > 0)
			{
				_totalItems = 0;
				// Zeroes every rectangle first, so nodes the layout skips, such as those below
				// MaxDepth, draw and hit-test as empty instead of keeping old positions.
				ReadjustRectangles(_items);
				PartitionRectangles(rect, items, subsum, 1, maxDepth);
				DrawItems(engine, rect, _items, subsum, 1, maxDepth);
			}
		}

		private void ReadjustRectangles(List<TreeMapItem> items)
		{
			items.ForEach(item =>
						{
							item.Rect = new _Rect(0, 0, 0, 0);
							item.IsTitle = false;
							item.Type = _treeMap.ChartType;
							if (item.Items.Count > 0)
								ReadjustRectangles(item.Items);
						});
		}
		
		/// <summary>
		/// Depth starts at 1. Children are laid out inside the parent's ItemsRect against the
		/// parent's value, so together they fill it, and that parent is marked as a title. A
		/// MaxDepth below 1 means no limit; MaxDepth 2 lays out levels 1 and 2 only and leaves
		/// deeper rectangles at zero.
		/// </summary>
		private void PartitionRectangles(_Rect rect, List<TreeMapItem> items, double sum, int depth, int maxDepth)
		{
			switch (_treeMap.ChartType)
			{
				case TreeMapType.Horizontal:
					TreeMapUtils.Horizontal(items, rect, sum);
					break;
				case TreeMapType.Vertical:
					TreeMapUtils.Vertical(items, rect, sum);
					break;
				case TreeMapType.Squarified:
					TreeMapUtils.Squarified(items, rect, sum);
					break;
			}
			// calculate item.ItemsRect
			items.ForEach(item =>
						{
							if (item.Items.Count > 0 && depth != maxDepth)
							{
								if (depth <= maxDepth || maxDepth < 1)
								{
									item.IsTitle = true;
									PartitionRectangles(item.ItemsRect, item.Items, item.Value, depth + 1, maxDepth);
								}
							}
			});
		}

		/// <summary>
		/// Paints each item, then recurses into its children so they paint over it. Each item's hit
		/// area is added after its children's areas, so in HitTest the first containing area is the
		/// innermost item.
		/// </summary>
		private void DrawItems(IRenderEngine engine, _Rect rect, List<TreeMapItem> items, double subsum, int level, int maxDepth)
		{
			int count = items.Count, ind = 0;

			if (count == 0)
				return;

			for (; ind < count; ind++)
			{
				TreeMapItem item = items[ind];
				double value = Math.Abs(item.Value);
				// The hit area uses the rectangle held before Draw is called.
				var oldRect = item.Rect;

				item.Draw(engine);

				var itemRect = new RectArea(oldRect);

				if (item.Items.Count > 0)
				{
					DrawItems(engine, item.ItemsRect, item.Items, value, level + 1, maxDepth);
				}

				//set hit test area tag
				itemRect.Tag = item.Item;

				//add hit test area to list
				_hitTestAreas.Add(itemRect);

				_totalItems++;
			}

			// draw highlighted item at the last
			TreeMapItem highlightedItem;
			// Runs at the end of every DrawItems call, nested ones included, so the outline may be
			// painted more than once. A title item gets both its title rect and its content rect
			// outlined, each inset by 1.
			if (_treeMap.SelectionMode == ChartSelectionMode.Point && _treeMap.SelectedItem != null && _itemToTreeItem.TryGetValue(_treeMap.SelectedItem, out highlightedItem) && highlightedItem != null)
			{
				var selectedStyle = ((IStyleProvider)_treeMap).GetStyle("Selected");
				if (selectedStyle != null)
				{
					engine.SetFill(selectedStyle.Fill);
					engine.SetStroke(selectedStyle.Stroke);
					engine.SetStrokeThickness(selectedStyle.StrokeThickness);
					engine.SetStrokePattern(selectedStyle.StrokePattern);
					if (highlightedItem.IsTitle)
					{
						var titleRect = highlightedItem.Rect;
						engine.DrawRect(titleRect.Left + 1, titleRect.Top + 1, titleRect.Width - 2, titleRect.Height - 2);
						var itemsRect = highlightedItem.ItemsRect;
						engine.DrawRect(itemsRect.Left + 1, itemsRect.Top + 1, itemsRect.Width - 2, itemsRect.Height - 2);
					}
					else
					{
						var itemRect = highlightedItem.Rect;
						engine.DrawRect(itemRect.Left + 1, itemRect.Top + 1, itemRect.Width - 2, itemRect.Height - 2);
					}
				}
			}
		}

		/// <summary>
		/// Draws a data label for each recorded hit area, parents included, using GetContent; the
		/// label-rendering event can cancel a label or change its text.
		/// </summary>
		private void DrawSecondaryAxisAndLabel(IRenderEngine engine)
		{
			// draw data label
			var dl = _treeMap.DataLabel;

			if (dl.Position == LabelPosition.None)
				return;

			bool cl = dl.ConnectingLine;
			int offset = dl.Offset;

			if (cl && offset == 0)
				offset = 8;


			_Style labelStyle = ((IStyleProvider)dl).GetStyle(null);
			engine.SetFill(labelStyle.Stroke);
			engine.SetStrokeThickness(labelStyle.StrokeThickness);
			engine.SetStroke(labelStyle.Stroke);
			engine.SetFont(labelStyle.Font);

			_Style border = dl.Border ? ((IStyleProvider)dl).GetStyle("Border") : null;

			for (int c = _hitTestAreas.Count, i = 0; i < c; i++)
			{
            //process only valid values
            var area = _hitTestAreas[i] as RectArea;
				if (area == null)
                continue;

            _Rect lr = area.Rect;

				//adjust area so that label point is at center
				_Point pt = new _Point(lr.Left + lr.Width / 2, lr.Top + lr.Height / 2);
				HitTestInfo hit = new HitTestInfo(_treeMap, pt, ChartElement.None);
				hit.SetSeriesPoint(null, i);
				hit.Item = area.Tag;
				string content = this.GetContent(hit, dl.Content);
				// Skips labels with empty text and cells with no width or height.
				if (string.IsNullOrEmpty(content) || lr.Width <= 0 || lr.Height <= 0)
					continue;

				if (!_treeMap.OnLabelRendering(engine, ref content, hit.Item, pt)) continue;

				// adjust label within rect
				int offsetForRect = 2;
				// With a border, the text area shrinks by 2 on each side, clamped at 0, so the
				// border drawn 2 outside the text stays inside the cell.
				if (border != null)
				{
					lr.Left += offsetForRect;
					lr.Top += offsetForRect;
					lr.Width -= 2 * offsetForRect;
					lr.Height -= 2 * offsetForRect;

					lr.Width = Math.Max(0, lr.Width);
					lr.Height = Math.Max(0, lr.Height);
				}

				// measure label
				_Size sizeContent = engine.MeasureString(content);

				_Rect borderRect = lr;

				// Resize the content to fit the outer border of chart
				if (sizeContent.Width > lr.Width)
				{
					if (dl.ContentOptions == ContentOptions.Trim)
						content = RenderUtils.Compact(engine, content, lr.Width, EllipsisFormat.End);
					else if (dl.ContentOptions == ContentOptions.WordWrap)
						content = RenderUtils.Wrap(engine, content, lr.Width, 0);

					sizeContent = engine.MeasureString(content);
				}

				// don't draw if there is not enough space
				if (sizeContent.Height > lr.Height)
				{
					continue;
				}

				// borderRect starts at the cell's top-left corner, and each case moves it. For
				// Center, a 100-wide cell at Left 10 holding 40-wide text puts the text at 10 +
				// 0.5 × 60 = 40.
				switch (dl.Position)
				{
					case LabelPosition.Center:
				  if (sizeContent.Width < lr.Width)
				  {
					  borderRect.Left = lr.Left + 0.5 * (lr.Width - sizeContent.Width);
				  }

						if (sizeContent.Height < lr.Height)
				  {
					  borderRect.Top = lr.Top + 0.5 * (lr.Height - sizeContent.Height);
				  }
						break;
			  
					case LabelPosition.Left:
						// y
				  if (sizeContent.Height < lr.Height)
				  {
					  borderRect.Top = lr.Top + 0.5 * (lr.Height - sizeContent.Height);
				  }
						break;

			   case LabelPosition.Right:
						// x
				  if (sizeContent.Width < lr.Width)
				  {
					  borderRect.Left = lr.Left + (lr.Width - sizeContent.Width);
				  }
				  // y
				  if (sizeContent.Height < lr.Height)
				  {
					  borderRect.Top = lr.Top + 0.5 * (lr.Height - sizeContent.Height);
				  }
						break;

			   case LabelPosition.Top:
						// x
				  if (sizeContent.Width < lr.Width)
				  {
					  borderRect.Left = lr.Left + 0.5 * (lr.Width - sizeContent.Width);
				  }
						break;

			   case LabelPosition.Bottom:
						// x
				  if (sizeContent.Width < lr.Width)
				  {
					  borderRect.Left = lr.Left + 0.5 * (lr.Width - sizeContent.Width);
				  }
				  // y
				  if (sizeContent.Height < lr.Height)
				  {
					  borderRect.Top = lr.Top + (lr.Height - sizeContent.Height);
				  }
				  break;
				}

				// draw border
				if (border != null)
				{
					// measure content
					engine.MeasureString(content, sizeContent);

					// draw border rect
					engine.SetFill(border.Fill);
					engine.SetStroke(border.Stroke);
					engine.SetStrokeThickness(border.StrokeThickness);
					engine.DrawRect(
						borderRect.Left - offsetForRect, borderRect.Top - offsetForRect,
						sizeContent.Width + 2 * offsetForRect, sizeContent.Height + 2 * offsetForRect);
				}

				// Restores the label style, because drawing the border changed fill, stroke and
				// thickness.
				if (labelStyle != null)
				{
					engine.SetFill(labelStyle.Stroke);
					engine.SetStrokeThickness(labelStyle.StrokeThickness);
					engine.SetStroke(labelStyle.Stroke);
				}
				engine.DrawString(content, new _Point(borderRect.Left, borderRect.Top));

				_treeMap.OnLabelRendered(engine, content, hit.Item, pt);
			}
		}

		#region HitTest
		/// <exclude/>
		public HitTestInfo HitTest(_Point pt)
		{
			// Tests the header, footer, legend and then the plot, and the first match wins; a
			// point in none of them keeps ChartElement.None.
			HitTestInfo ht = new HitTestInfo(_treeMap, pt, ChartElement.None);

			if (HeaderRect.Contains(pt.X, pt.Y))
				ht.ChartElement = ChartElement.Header;
			else if (FooterRect.Contains(pt.X, pt.Y))
				ht.ChartElement = ChartElement.Footer;
			else if (LegendRect.Contains(pt.X, pt.Y))
				ht.ChartElement = ChartElement.Legend;
			else if (_chartRect.Contains(pt.X, pt.Y))
			{
				int c = _hitTestAreas.Count;
				double nearestDistance = double.NaN;
				IHitArea nearestArea = null;
				for (int i = 0; i < c; i++)
				{
					_Point p = new _Point(pt.X, pt.Y);
					IHitArea area = _hitTestAreas[i];
					// Areas are in child-before-parent order, so the first containing area is the
					// innermost item, and it ends the scan with distance 0.
					if (area.Contains(p))
					{
						ht.SetSeriesPoint(null, i);
						ht.Distance = 0;
						ht.Item = area.Tag;
						break;
					}
					double dist = area.Distance(p);
					if (!double.IsNaN(dist) && (double.IsNaN(nearestDistance) || dist < nearestDistance))
					{
						nearestDistance = dist;
						nearestArea = area;
					}
				}

				// Unless a containing area set the distance to 0, the nearest area by Distance is
				// reported; areas that return NaN never qualify.
				if (ht.Distance != 0)
				{
					if (nearestArea != null)
					{
						ht.SetSeriesPoint(null, _hitTestAreas.IndexOf(nearestArea));

						ht.Distance = nearestDistance;
						ht.Item = nearestArea.Tag;
					}
				}
				ht.ChartElement = ChartElement.ChartArea;
			}
			return ht;
		}
		#endregion HitTest

		/// <summary>
		/// Index in _itemList of the top-level ancestor of the shown level, or -1 when not drilled
		/// down or when that ancestor is not in _itemList.
		/// </summary>
		internal int CurrentRootIndex
		{
			get
			{
				if (CurrentItems != null && CurrentItems.Any())
				{
					var topParent = this.GetTopParent(CurrentItems.FirstOrDefault());
					var parentIndex = this._itemList.IndexOf(topParent);
					return parentIndex;
				}
				return -1;
			}

		}
		private TreeItem GetTopParent(TreeItem currentItem)
		{
			if (currentItem.ParentItem != null)
			{
				return GetTopParent(currentItem.ParentItem);
			}
			else
			{
				return currentItem;
			}
		}

		/// <exclude/>
		public string GetContent(HitTestInfo hti, string template)
		{
			// An empty template falls back to the series name and y value on two lines; with no
			// Item, the template is returned without any keyword replacement.
			if (string.IsNullOrEmpty(template))
				template = "{seriesName}\n{y}";

			if (hti.Item == null)
				return template;

			// The indexer throws KeyNotFoundException unless CreateNode registered the item in the
			// latest build.
			TreeMapItem item = _itemToTreeItem[hti.Item];
			Keywords key = new Keywords(hti);
			key["name"] = item.Label;
			// Adds name and value keywords to those that Keywords derives from the hit info.
			key["value"] = item.Value;

			return key.Replace(template);
		}

		/// <exclude/>
		public List<TreeItem> ProcessedItems
		{
			get { return _processedItems; }
		}
		/// <exclude/>
		public List<TreeItem> CurrentItems
		{
			get;
			set;
		}
	}
}
