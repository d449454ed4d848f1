using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace C1.Chart
{
	/// <summary>
	/// A node of the hierarchy shown by tree maps and sunbursts: a bound item (with its children
	/// read from the child items path), or a group of flat items with the same name.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class TreeItem
	{
		private readonly List<TreeItem> _items = new List<TreeItem>();
		private readonly List<object> _flatItems = new List<object>();

		/// <summary>
		/// Gets or sets the name of the node.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the value of the node; a parent gets the sum of its children.
		/// </summary>
		public double Value { get; set; }

		/// <summary>
		/// Gets the child nodes.
		/// </summary>
		public List<TreeItem> Items
		{
			get { return _items; }
		}

		/// <summary>
		/// Gets whether the node has child nodes.
		/// </summary>
		public bool HasItems
		{
			get { return _items.Count > 0; }
		}

		/// <summary>
		/// Gets or sets the parent node.
		/// </summary>
		public TreeItem ParentItem { get; set; }

		/// <summary>
		/// Gets or sets the bound item of the node; null for a group of flat items.
		/// </summary>
		public object OriginalItem { get; set; }

		/// <summary>
		/// Gets the flat items the node stands for.
		/// </summary>
		public List<object> OriginalFlatItems
		{
			get { return _flatItems; }
		}

		/// <summary>
		/// Gets or sets the index of the node in the flat list of all nodes.
		/// </summary>
		public int Index { get; set; }

		/// <summary>
		/// Gets or sets the index of the top-level node the node belongs to.
		/// </summary>
		public int RootIndex { get; set; }

		/// <summary>
		/// Gets or sets whether the node is selected.
		/// </summary>
		public bool IsSelected { get; set; }
	}

	/// <summary>
	/// Builds the node tree of a tree map from its items.
	/// </summary>
	internal static class TreeItemsCreator
	{
		/// <summary>
		/// Builds the nodes. With a child items path (comma-separated by level, the last one
		/// repeating) every item is a node with its children; without it the flat items are
		/// grouped by the names of bindingName, one comma-separated name a level. Leaves take the
		/// value of the binding.
		/// </summary>
		public static List<TreeItem> CreateNodes(IEnumerable items, string binding, string bindingName, string childItemsPath)
		{
			var result = new List<TreeItem>();
			if (items == null)
				return result;
			var valuePath = FirstBinding(binding);
			if (!string.IsNullOrEmpty(childItemsPath))
			{
				var paths = childItemsPath.Split(',').Select(p => p.Trim()).ToArray();
				AddHierarchical(result, null, items, valuePath, bindingName, paths, 0);
			}
			else
			{
				var names = string.IsNullOrEmpty(bindingName)
					? new string[0]
					: bindingName.Split(',').Select(n => n.Trim()).Where(n => n.Length > 0).ToArray();
				AddGroups(result, null, items.Cast<object>().ToList(), valuePath, names, 0);
			}
			return result;
		}

		private static string FirstBinding(string binding)
		{
			var bindings = DataUtils.SplitBindings(binding);
			return bindings == null || bindings.Length == 0 ? null : bindings[0];
		}

		private static double LeafValue(object item, string valuePath)
		{
			double d = string.IsNullOrEmpty(valuePath) ? double.NaN : DataUtils.ToDouble(DataUtils.GetValue(item, valuePath));
			return DataUtils.IsValid(d) ? d : 0;
		}

		private static void AddHierarchical(List<TreeItem> list, TreeItem parent, IEnumerable items, string valuePath,
			string bindingName, string[] paths, int level)
		{
			foreach (var item in items)
			{
				if (item == null)
					continue;
				var node = new TreeItem
				{
					OriginalItem = item,
					ParentItem = parent,
					Name = DataUtils.GetValue(item, bindingName)?.ToString(),
					Value = LeafValue(item, valuePath)
				};
				node.OriginalFlatItems.Add(item);
				var children = DataUtils.GetValue(item, paths[Math.Min(level, paths.Length - 1)]) as IEnumerable;
				if (children != null && !(children is string))
					AddHierarchical(node.Items, node, children, valuePath, bindingName, paths, level + 1);
				if (node.HasItems)
					node.Value = node.Items.Sum(c => c.Value);
				list.Add(node);
			}
		}

		private static void AddGroups(List<TreeItem> list, TreeItem parent, List<object> items, string valuePath,
			string[] names, int level)
		{
			if (names.Length == 0)
			{
				foreach (var item in items)
				{
					if (item == null)
						continue;
					var node = new TreeItem { OriginalItem = item, ParentItem = parent, Value = LeafValue(item, valuePath) };
					node.OriginalFlatItems.Add(item);
					list.Add(node);
				}
				return;
			}

			// Groups keep the order in which their names first occur.
			var groups = new List<KeyValuePair<string, List<object>>>();
			var index = new Dictionary<string, int>();
			foreach (var item in items)
			{
				if (item == null)
					continue;
				var key = DataUtils.GetValue(item, names[level])?.ToString() ?? string.Empty;
				int i;
				if (!index.TryGetValue(key, out i))
				{
					i = groups.Count;
					index[key] = i;
					groups.Add(new KeyValuePair<string, List<object>>(key, new List<object>()));
				}
				groups[i].Value.Add(item);
			}

			foreach (var group in groups)
			{
				var node = new TreeItem { Name = group.Key, ParentItem = parent };
				node.OriginalFlatItems.AddRange(group.Value);
				if (level + 1 < names.Length)
				{
					AddGroups(node.Items, node, group.Value, valuePath, names, level + 1);
					node.Value = node.Items.Sum(c => c.Value);
				}
				else
				{
					node.Value = group.Value.Sum(item => LeafValue(item, valuePath));
				}
				list.Add(node);
			}
		}
	}

	/// <summary>
	/// Reads hierarchical data for sunbursts.
	/// </summary>
	internal static class HierarchicalUtils
	{
		/// <summary>
		/// Builds the node tree of the items; see <see cref="TreeItemsCreator.CreateNodes"/>.
		/// </summary>
		public static List<TreeItem> Extract(object itemsSource, string binding, string bindingName, string childItemsPath)
		{
			return TreeItemsCreator.CreateNodes(Helper.GetEnumerable(itemsSource), binding, bindingName, childItemsPath);
		}
	}

	/// <summary>
	/// A tile of a tree map. A tile whose children are shown keeps a title band at its top;
	/// <see cref="Rect"/> is then that band and <see cref="ItemsRect"/> the area of the children.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class TreeMapItem
	{
		private readonly ITreeMap _treeMap;
		private readonly double _titleHeight;
		private readonly List<TreeMapItem> _items = new List<TreeMapItem>();
		private _Rect _rect;

		/// <summary>
		/// Initializes a tile of the tree map with the height of its title band.
		/// </summary>
		public TreeMapItem(ITreeMap treeMap, double titleHeight)
		{
			_treeMap = treeMap;
			_titleHeight = titleHeight;
			Max = double.MinValue;
			Min = double.MaxValue;
		}

		/// <summary>
		/// Gets or sets the parent tile.
		/// </summary>
		public TreeMapItem Parent { get; set; }

		/// <summary>
		/// Gets or sets the depth, 1 for the top level.
		/// </summary>
		public int Depth { get; set; }

		/// <summary>
		/// Gets or sets the data item of the tile.
		/// </summary>
		public object Item { get; set; }

		/// <summary>
		/// Gets the child tiles.
		/// </summary>
		public List<TreeMapItem> Items
		{
			get { return _items; }
		}

		/// <summary>
		/// Gets or sets the label.
		/// </summary>
		public string Label { get; set; }

		/// <summary>
		/// Gets or sets the value.
		/// </summary>
		public double Value { get; set; }

		/// <summary>
		/// Gets or sets the largest value of the children.
		/// </summary>
		public double Max { get; set; }

		/// <summary>
		/// Gets or sets the smallest value of the children.
		/// </summary>
		public double Min { get; set; }

		/// <summary>
		/// Gets or sets the fill of the title band.
		/// </summary>
		public object TitleFill { get; set; }

		/// <summary>
		/// Gets or sets the outline of the title band.
		/// </summary>
		public object TitleStroke { get; set; }

		/// <summary>
		/// Gets or sets the fill of the tile.
		/// </summary>
		public object Fill { get; set; }

		/// <summary>
		/// Gets or sets the outline of the tile.
		/// </summary>
		public object Stroke { get; set; }

		/// <summary>
		/// Gets or sets the layout of the tree map.
		/// </summary>
		public TreeMapType Type { get; set; }

		/// <summary>
		/// Gets or sets whether the tile shows its children under a title band.
		/// </summary>
		public bool IsTitle { get; set; }

		/// <summary>
		/// Gets or sets the rectangle of the tile; with a title band, gets the band.
		/// </summary>
		public _Rect Rect
		{
			get
			{
				if (IsTitle)
					return new _Rect(_rect.Left, _rect.Top, _rect.Width, Math.Min(_titleHeight, _rect.Height));
				return _rect;
			}
			set { _rect = value; }
		}

		/// <summary>
		/// Gets the rectangle of the children: the tile below its title band.
		/// </summary>
		public _Rect ItemsRect
		{
			get
			{
				if (IsTitle)
				{
					double h = Math.Min(_titleHeight, _rect.Height);
					return new _Rect(_rect.Left, _rect.Top + h, _rect.Width, _rect.Height - h);
				}
				return _rect;
			}
		}

		/// <summary>
		/// Draws the tile (or its title band).
		/// </summary>
		public void Draw(IRenderEngine engine)
		{
			var r = Rect;
			if (r.Width <= 0 || r.Height <= 0)
				return;
			if (_treeMap != null)
				_treeMap.OnNodeRendering(engine, Item, r.Left, r.Top, r.Width, r.Height, Depth, IsTitle);

			engine.SetFill(IsTitle ? TitleFill : Fill);
			engine.SetStroke(IsTitle ? TitleStroke : Stroke);
			engine.SetStrokeThickness(1);
			engine.SetStrokePattern(null);
			engine.DrawRect(r.Left, r.Top, r.Width, r.Height);

			if (_treeMap != null)
				_treeMap.OnNodeRendered(engine, Item, r.Left, r.Top, r.Width, r.Height, Depth, IsTitle);
		}
	}
}
