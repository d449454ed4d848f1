using System.Collections;
using System.Collections.Generic;

namespace C1.Chart.Standard
{
	/// <summary>
	/// Represents the treemap chart control.
	/// </summary>
	public class TreeMap : FlexChartBase, ITreeMap
	{
		#region ** fields

		private TreeMapRenderer _renderer;

		private DataLabel _dataLabel;

		#endregion

		#region ** object model

		/// <summary>
		/// Initializes a new instance of the <see cref="TreeMap"/> class.
		/// </summary>
		public TreeMap()
			: base()
		{
			// Labels default to each node's name, centered in its rectangle.
			_dataLabel = new DataLabel(this) { Content = "{name}", Position = LabelPosition.Center };
			// The renderer is created after the data label, because it receives this chart and may
			// read its members.
			_renderer = new TreeMapRenderer(this);
		}

		internal TreeMapRenderer Renderer
		{
			get
			{
				return _renderer;
			}
		}

		/// <summary>
		/// Gets or sets a string containing the navigation property to bind to the TreeMap' point values.
		/// </summary>
		public string Binding { get; set; }

		/// <summary>
		/// Gets or sets a string containing the navigation property to bind to the TreeMap' point labels.
		/// </summary>
		public string BindingName { get; set; }

		/// <summary>
		/// Gets or sets a string containing the name of the navigation property to bind to child items collection.
		/// </summary>
		public string ChildItemsPath { get; set; }

		/// <summary>
		/// Gets or sets an enumerable whose elements contain data to populate TreeMap control.
		/// </summary>
		public object DataSource { get; set; }

		/// <summary>
		/// Gets or sets the treemap chart type
		/// </summary>
		public TreeMapType ChartType { get; set; }


		/// <summary>
		/// Gets the data labels.
		/// </summary>
		/// <value>
		/// The data label.
		/// </value>
		public DataLabel DataLabel
		{
			get { return _dataLabel; }
		}

		/// <summary>
		/// Gets the selectedItem
		/// </summary>
		public object SelectedItem { get; set; }


		/// <summary>
		/// Gets or sets the maximum depth for nodes defined in the initial definition of the tree.
		/// </summary>
		/// <value>
		/// The maximum depth.
		/// </value>
		/// <remarks>
		/// This property allows to set the levels that should be shown in the post. For instance if the MaxDepth is set to two or three, only two or three series of items will be shown no matter how deep is the hierarchy.
		/// </remarks>
		public int MaxDepth { get; set; }

		IEnumerable ITreeMap.Items
		{
			// The data source is wrapped as an enumerable each time it is read.
			get { return Helper.GetEnumerable(DataSource); }
		}

		string ITreeMap.Binding
		{
			get { return Binding; }
		}

		string ITreeMap.BindingName
		{
			get { return BindingName; }
		}


		IDataLabel ITreeMap.DataLabel
		{
			get { return DataLabel; }
		}

		string[] ITreeMap.GetLegendLabels()
		{
			return _renderer.GetLegendLabels();
		}

		bool ITreeMap.OnLabelRendering(IRenderEngine engine, ref string content, object item, _Point rect)
		{
			// Returning true lets label rendering go ahead with the content unchanged.
			return true;
		}

		void ITreeMap.OnLabelRendered(IRenderEngine engine, string content, object item, _Point rect)
		{
		}

		/// <summary>
		/// The node rendering hooks are left empty on purpose.
		/// </summary>
		void ITreeMap.OnNodeRendering(IRenderEngine engine, object item, double x, double y, double width, double height, int level, bool label)
		{

		}

		void ITreeMap.OnNodeRendered(IRenderEngine engine, object item, double x, double y, double width, double height, int level, bool label)
		{

		}
		#endregion
	}
}
